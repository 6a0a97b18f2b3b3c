' Decides whether the current local time falls outside the opening hours stored for an account and
' partition, and returns True when it does. One schedule row is read from the horario table, and
' the column set to use is picked by weekday: lun, mar, mie, jue, vie, sab or dom. Each day can
' have two windows, each switched on by activo1 or activo2. Window 1 is tested first. When window
' 2 is active and the time is already past window 1's close, control jumps to the subhorario label
' and window 2 is tested. Both windows share the inicio and fin variables. A missing row, an
' inactive schedule or any error gives False.
Partial Module Module2

    ''' <summary>
    ''' Returns True only when a time window says the current time is outside it. It returns False
    ''' when the time is inside a window, when no row matches, when neither window is active, or
    ''' when an exception escapes the inner handlers. The two strings are sent as query parameters
    ''' and are also written into log messages.
    ''' </summary>
    Private Function fuera_apert(ByVal cuenta_m0 As String, ByVal num_part_m0 As String) As Boolean
        ' Declared outside the Try so the outer Catch can still close a recordset left open by a
        ' failure.
        Dim rs As ADODB.Recordset
        Try
            ' Sets the function's implicit return value. Every branch below still ends with an
            ' explicit Return.
            fuera_apert = False
            ' With Monday as the first day, Weekday gives Monday = 1 through Sunday = 7. On a
            ' Wednesday, day is 3, so only the mie_ blocks run.
            Dim day As Integer = Weekday(Now, FirstDayOfWeek.Monday)
            ' Formatting to HH:mm:ss and converting back keeps only the time of day. The date part
            ' falls back to the base date that Date values get from time-only text. This lets
            ' ahora be compared directly with schedule times built the same way. Example: at
            ' 13:05:42 on any date, ahora holds 13:05:42 on that base date.
            Dim ahora As Date = Format(CDate(Now.ToUniversalTime.ToLocalTime), "HH:mm:ss")
            ' Holds the start of the window under test. Window 2 reuses the value window 1 left
            ' behind unless it overwrites it.
            Dim inicio As Date
            ' Holds the end of the window under test. It is shared between the two windows in the
            ' same way as inicio.
            Dim fin As Date
            rs = New ADODB.Recordset
            Dim cmd As New ADODB.Command
            ' The query runs on the connection held in dbs, which must already be open before this
            ' function is called.
            cmd.ActiveConnection = dbs
            ' Only the first matching row is read further down. Any extra rows for the same
            ' account and partition are ignored.
            cmd.CommandText = "select * from horario where cuenta_mst = ? and num_part = ?"
            ' A variable-length text parameter needs a size above zero, so an empty account still
            ' gets size 1. Appending "" turns a Nothing argument into an empty string. An empty
            ' account then matches only rows whose cuenta_mst is empty.
            cmd.Parameters.Append(cmd.CreateParameter("cuenta_mst", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(cuenta_m0)), cuenta_m0 & ""))
            ' Built the same way as the account parameter, so an empty or Nothing partition is
            ' sent as an empty string of size 1.
            cmd.Parameters.Append(cmd.CreateParameter("num_part", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(num_part_m0)), num_part_m0 & ""))
            ' The cursor is read-only, so this function never changes the horario table. Fields
            ' are only read from the current row.
            rs.Open(cmd, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' With no matching row, control skips to the cleanup and the function returns False,
            ' meaning not outside hours.
            If Not rs.EOF Then
                Try
                    ' Resetting to Nothing makes both times midnight on the base date. If a close
                    ' time is null or 00:00:00, fin stays midnight, so fin < ahora is true at any
                    ' moment after midnight and the time counts as past the close.
                    inicio = Nothing
                    fin = Nothing
                    ' The flag is tested through its text form. Only a value whose ToString is
                    ' exactly "True" turns window 1 on. A null, a False or any other text skips
                    ' straight to subhorario.
                    If Not IsDBNull(rs.Fields("activo1").Value) Then
                        If rs.Fields("activo1").Value.ToString = "True" Then
                            ' Monday, using the lun_ columns. Each day block follows the same
                            ' sequence: read the opening time, apply ret_ing, read the close time,
                            ' then test.
                            If day = 1 Then
                                Try
                                    ' An opening time that is null or reads as 00:00:00 leaves
                                    ' inicio at midnight. Both cases are treated as no opening
                                    ' time and force the outside result further down.
                                    If Not IsDBNull(rs.Fields("lun_ap1").Value) Then
                                        ' Both sides are reduced to HH:mm:ss text, so any date
                                        ' part stored with the time does not affect the zero
                                        ' check.
                                        If Not (Format(DateTime.Parse(rs.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            inicio = Format(DateTime.Parse(rs.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' This runs after the opening time is read, so when
                                    ' ret_ing_lun is set and not zero, its result replaces inicio.
                                    ' That result is RestarHoras applied to lun_ap1 and
                                    ' ret_ing_lun.
                                    If Not IsDBNull(rs.Fields("ret_ing_lun").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ' The text returned by RestarHoras is parsed and
                                            ' reformatted to HH:mm:ss. If it cannot be parsed, an
                                            ' exception is raised and handled by this day's Catch,
                                            ' and control falls through to window 2.
                                            inicio = Format(DateTime.Parse(RestarHoras(rs.Fields("lun_ap1").Value.ToString, rs.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    ' The close time sets fin. A null or 00:00:00 close keeps fin
                                    ' at midnight, which the test below treats as already past.
                                    If Not IsDBNull(rs.Fields("lun_ci1").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("lun_ci1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            fin = Format(DateTime.Parse(rs.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Now counts as outside window 1 when the opening time is null
                                    ' or 00:00:00, when it is before the start, or when it is
                                    ' after the close. Both comparisons are strict, so exactly at
                                    ' the start or close time counts as inside. Example: for
                                    ' 08:00:00–12:00:00 with no allowance, 07:30:00 and 13:00:00
                                    ' are outside and 10:00:00 is inside. A null opening time
                                    ' ends the test before the time text is parsed.
                                    If IsDBNull(rs.Fields("lun_ap1").Value) OrElse (Format(DateTime.Parse(rs.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or inicio > ahora Or fin < ahora Then
                                        ' Being outside window 1 gives True directly unless window
                                        ' 2 is active and the time is past window 1's close.
                                        ' Example: window 1 is 08:00–12:00, window 2 is
                                        ' 15:00–19:00, and it is 13:00. Since 12:00 < 13:00, the
                                        ' jump to window 2 is taken, and 15:00 > 13:00 then
                                        ' returns True.
                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                ' Before window 1 opens, window 2 is never
                                                ' consulted. With the same hours at 07:00, fin 12:00
                                                ' is not before 07:00, so the function returns True
                                                ' here.
                                                If fin < ahora Then
                                                    GoTo subhorario
                                                End If

                                            End If
                                        End If
                                        ' The recordset is closed here because this Return skips
                                        ' the cleanup at the end of the function.
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    Else
                                        ' Inside window 1 the answer is False at once, whatever
                                        ' window 2 says.
                                        rs.Close()
                                        rs = Nothing
                                        Return False
                                    End If
                                Catch ex As Exception
                                    ' After logging, control leaves this block. The later day
                                    ' checks do not match, so execution reaches subhorario and
                                    ' window 2 can still decide.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Fuerta Apert - activo 1 - dia 1 - " & cuenta_m0 & " -  num_part: " & num_part_m0)
                                End Try
                            End If
                            ' Tuesday, using the mar_ columns, with the same steps and outcomes as
                            ' the Monday block.
                            If day = 2 Then
                                Try
                                    If Not IsDBNull(rs.Fields("mar_ap1").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            inicio = Format(DateTime.Parse(rs.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Tuesday has one ret_ing_mar value, and it is shared by both
                                    ' windows. The window 2 block applies it to mar_ap2.
                                    If Not IsDBNull(rs.Fields("ret_ing_mar").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            inicio = Format(DateTime.Parse(RestarHoras(rs.Fields("mar_ap1").Value.ToString, rs.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("mar_ci1").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("mar_ci1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            fin = Format(DateTime.Parse(rs.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Example: window 1 is 09:00–13:00 with no ret_ing and window
                                    ' 2 is inactive. At 14:30, fin 13:00 < 14:30 gives outside,
                                    ' the activo2 check fails, and the function returns True.
                                    If IsDBNull(rs.Fields("mar_ap1").Value) OrElse (Format(DateTime.Parse(rs.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or inicio > ahora Or fin < ahora Then
                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                If fin < ahora Then
                                                    ' The GoTo leaves this Try and its Catch. inicio and
                                                    ' fin keep the Tuesday window 1 values when window 2
                                                    ' starts.
                                                    GoTo subhorario
                                                End If

                                            End If
                                        End If
                                        ' This is the outside result for Tuesday. The recordset is
                                        ' released before returning.
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    Else
                                        ' This is the inside result for Tuesday. Window 2 is not
                                        ' examined.
                                        rs.Close()
                                        rs = Nothing
                                        Return False
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' The log text names the window and day, so a failure can be
                                    ' traced to one column group.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Fuerta Apert - activo 1 - dia 2 - " & cuenta_m0 & " -  num_part: " & num_part_m0)
                                End Try
                            End If
                            ' Wednesday, using the mie_ columns, with the same steps as the other
                            ' days apart from the close-time check below.
                            If day = 3 Then
                                Try
                                    If Not IsDBNull(rs.Fields("mie_ap1").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            inicio = Format(DateTime.Parse(rs.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("ret_ing_mie").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            inicio = Format(DateTime.Parse(RestarHoras(rs.Fields("mie_ap1").Value.ToString, rs.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("mie_ci1").Value) Then
                                        ' Here the stored close text itself is compared with
                                        ' 00:00:00, without parsing it first. A value whose text
                                        ' carries a date part or another layout is therefore used
                                        ' as a close time even when its time is midnight.
                                        If Not (rs.Fields("mie_ci1").Value.ToString = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            fin = Format(DateTime.Parse(rs.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Example: window 1 is 08:00–17:00 and it is Wednesday 12:00.
                                    ' Neither 08:00 > 12:00 nor 17:00 < 12:00 holds, and the
                                    ' opening time is set, so the Else branch returns False.
                                    If IsDBNull(rs.Fields("mie_ap1").Value) OrElse (Format(DateTime.Parse(rs.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or inicio > ahora Or fin < ahora Then
                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                If fin < ahora Then
                                                    GoTo subhorario
                                                End If

                                            End If
                                        End If
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    Else
                                        rs.Close()
                                        rs = Nothing
                                        Return False
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' Logging failures in a day block does not stop the run. The
                                    ' function carries on at subhorario.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Fuerta Apert - activo 1 - dia 3 - " & cuenta_m0 & " -  num_part: " & num_part_m0)
                                End Try
                            End If
                            ' Thursday, using the jue_ columns, with the same steps and outcomes
                            ' as Monday.
                            If day = 4 Then
                                Try
                                    If Not IsDBNull(rs.Fields("jue_ap1").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            inicio = Format(DateTime.Parse(rs.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("ret_ing_jue").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            inicio = Format(DateTime.Parse(RestarHoras(rs.Fields("jue_ap1").Value.ToString, rs.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("jue_ci1").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("jue_ci1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            fin = Format(DateTime.Parse(rs.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' The comparisons are strict. With a 08:00–17:00 window,
                                    ' 17:00:00 counts as inside, and 17:00:01 counts as outside or
                                    ' as a jump to window 2.
                                    If IsDBNull(rs.Fields("jue_ap1").Value) OrElse (Format(DateTime.Parse(rs.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or inicio > ahora Or fin < ahora Then
                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                If fin < ahora Then
                                                    ' The jump happens only after the time has passed
                                                    ' window 1's close. Times before the opening were
                                                    ' already settled as outside.
                                                    GoTo subhorario
                                                End If

                                            End If
                                        End If
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    Else
                                        rs.Close()
                                        rs = Nothing
                                        Return False
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Fuerta Apert - activo 1 - dia 4 - " & cuenta_m0 & " -  num_part: " & num_part_m0)
                                End Try
                            End If
                            ' Friday, using the vie_ columns, with the same steps and outcomes as
                            ' Monday.
                            If day = 5 Then
                                Try
                                    If Not IsDBNull(rs.Fields("vie_ap1").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            inicio = Format(DateTime.Parse(rs.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("ret_ing_vie").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            inicio = Format(DateTime.Parse(RestarHoras(rs.Fields("vie_ap1").Value.ToString, rs.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("vie_ci1").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("vie_ci1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            fin = Format(DateTime.Parse(rs.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' If ret_ing_vie is set, inicio comes from the RestarHoras
                                    ' result rather than from vie_ap1. The null and 00:00:00 test,
                                    ' however, still looks at vie_ap1 itself.
                                    If IsDBNull(rs.Fields("vie_ap1").Value) OrElse (Format(DateTime.Parse(rs.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or inicio > ahora Or fin < ahora Then
                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                If fin < ahora Then
                                                    GoTo subhorario
                                                End If

                                            End If
                                        End If
                                        rs.Close()
                                        rs = Nothing
                                        ' This is the outside result for Friday. No later block
                                        ' runs.
                                        Return True
                                    Else
                                        rs.Close()
                                        rs = Nothing
                                        Return False
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Fuerta Apert - activo 1 - dia 5 - " & cuenta_m0 & " -  num_part: " & num_part_m0)
                                End Try
                            End If
                            ' Saturday, using the sab_ columns, with the same steps and outcomes
                            ' as Monday.
                            If day = 6 Then
                                Try
                                    If Not IsDBNull(rs.Fields("sab_ap1").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            inicio = Format(DateTime.Parse(rs.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("ret_ing_sab").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            inicio = Format(DateTime.Parse(RestarHoras(rs.Fields("sab_ap1").Value.ToString, rs.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("sab_ci1").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("sab_ci1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            fin = Format(DateTime.Parse(rs.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Example: sab_ap1 is 00:00:00 and activo2 is not "True". The
                                    ' zero check alone makes this true, and the function returns
                                    ' True for all of Saturday.
                                    If IsDBNull(rs.Fields("sab_ap1").Value) OrElse (Format(DateTime.Parse(rs.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or inicio > ahora Or fin < ahora Then
                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                If fin < ahora Then
                                                    GoTo subhorario
                                                End If

                                            End If
                                        End If
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    Else
                                        rs.Close()
                                        rs = Nothing
                                        Return False
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Fuerta Apert - activo 1 - dia 6 - " & cuenta_m0 & " -  num_part: " & num_part_m0)
                                End Try
                            End If
                            ' Sunday is day 7 because the week starts on Monday. It uses the dom_
                            ' columns.
                            If day = 7 Then
                                Try
                                    If Not IsDBNull(rs.Fields("dom_ap1").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            inicio = Format(DateTime.Parse(rs.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("ret_ing_dom").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            inicio = Format(DateTime.Parse(RestarHoras(rs.Fields("dom_ap1").Value.ToString, rs.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("dom_ci1").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("dom_ci1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            fin = Format(DateTime.Parse(rs.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' A Sunday with window 1 active and both times null is always
                                    ' outside window 1. It moves to window 2 only when activo2 is
                                    ' "True" and fin, still midnight, is before the current time.
                                    If IsDBNull(rs.Fields("dom_ap1").Value) OrElse (Format(DateTime.Parse(rs.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or inicio > ahora Or fin < ahora Then
                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                If fin < ahora Then
                                                    GoTo subhorario
                                                End If

                                            End If
                                        End If
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    Else
                                        rs.Close()
                                        rs = Nothing
                                        Return False
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' As in the other day blocks, the error is logged and control
                                    ' continues at subhorario.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Fuerta Apert - activo 1- dia 7 - " & cuenta_m0 & " -  num_part: " & num_part_m0)
                                End Try
                            End If
                        End If
                    End If
' This point is reached by the GoTo above. It is also reached by falling through when window 1 is
' inactive or when its block raised an exception.
subhorario:
                    ' Window 2 is tested in three cases: after the jump, when activo1 is not
                    ' "True", or when a window 1 block raised an exception. activo2 must read
                    ' exactly "True".
                    If Not IsDBNull(rs.Fields("activo2").Value) Then
                        If rs.Fields("activo2").Value.ToString = "True" Then
                            ' Monday window 2, using lun_ap2 and lun_ci2 together with the same
                            ' ret_ing_lun as window 1.
                            If day = 1 Then
                                Try
                                    ' inicio and fin are not reset here. A null or 00:00:00 field
                                    ' in window 2 leaves the value from window 1, or midnight if
                                    ' window 1 was skipped.
                                    If Not IsDBNull(rs.Fields("lun_ap2").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            inicio = Format(DateTime.Parse(rs.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' The same allowance column as window 1. When it is set, the
                                    ' RestarHoras result for lun_ap2 replaces inicio.
                                    If Not IsDBNull(rs.Fields("ret_ing_lun").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            inicio = Format(DateTime.Parse(RestarHoras(rs.Fields("lun_ap2").Value.ToString, rs.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("lun_ci2").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("lun_ci2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            fin = Format(DateTime.Parse(rs.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Only the outside case returns here. When the time is inside
                                    ' window 2, for example 16:00 with 15:00–19:00, the block ends
                                    ' without returning and the function later returns False from
                                    ' the cleanup path.
                                    If IsDBNull(rs.Fields("lun_ap2").Value) OrElse (Format(DateTime.Parse(rs.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or inicio > ahora Or fin < ahora Then
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' After logging, no later day matches, so the function ends
                                    ' through the cleanup and returns False.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Fuerta Apert - activo 2 - dia 1 - " & cuenta_m0 & " -  num_part: " & num_part_m0)
                                End Try
                            End If
                            ' Tuesday window 2, using the mar_ap2 and mar_ci2 columns.
                            If day = 2 Then
                                Try
                                    If Not IsDBNull(rs.Fields("mar_ap2").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            inicio = Format(DateTime.Parse(rs.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("ret_ing_mar").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ' RestarHoras here gets mar_ap2 and the shared
                                            ' ret_ing_mar. Its parsed HH:mm:ss result becomes the
                                            ' start of window 2.
                                            inicio = Format(DateTime.Parse(RestarHoras(rs.Fields("mar_ap2").Value.ToString, rs.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("mar_ci2").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("mar_ci2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            fin = Format(DateTime.Parse(rs.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' A null or 00:00:00 mar_ap2 means outside, so the function
                                    ' returns True even if window 1 made the jump.
                                    If IsDBNull(rs.Fields("mar_ap2").Value) OrElse (Format(DateTime.Parse(rs.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or inicio > ahora Or fin < ahora Then
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Fuerta Apert - activo 2 - dia 2 - " & cuenta_m0 & " -  num_part: " & num_part_m0)
                                End Try
                            End If
                            ' Wednesday window 2, using the mie_ap2 and mie_ci2 columns.
                            If day = 3 Then
                                Try
                                    If Not IsDBNull(rs.Fields("mie_ap2").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            inicio = Format(DateTime.Parse(rs.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("ret_ing_mie").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            inicio = Format(DateTime.Parse(RestarHoras(rs.Fields("mie_ap2").Value.ToString, rs.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("mie_ci2").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("mie_ci2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ' Unlike the window 1 block for Wednesday, this close
                                            ' time is parsed before the zero check, as on the
                                            ' other days.
                                            fin = Format(DateTime.Parse(rs.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Example: window 2 is 16:00–20:00 and it is 21:00. fin 20:00
                                    ' < 21:00, so the function returns True.
                                    If IsDBNull(rs.Fields("mie_ap2").Value) OrElse (Format(DateTime.Parse(rs.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or inicio > ahora Or fin < ahora Then
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Fuerta Apert - activo 2 - dia 3 - " & cuenta_m0 & " -  num_part: " & num_part_m0)
                                End Try
                            End If
                            ' Thursday window 2, using the jue_ap2 and jue_ci2 columns.
                            If day = 4 Then
                                Try
                                    If Not IsDBNull(rs.Fields("jue_ap2").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            inicio = Format(DateTime.Parse(rs.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("ret_ing_jue").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            inicio = Format(DateTime.Parse(RestarHoras(rs.Fields("jue_ap2").Value.ToString, rs.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("jue_ci2").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("jue_ci2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            fin = Format(DateTime.Parse(rs.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' If jue_ci2 is null, fin keeps window 1's close. Had that
                                    ' close been 12:00, a time of 16:00 would count as outside
                                    ' here.
                                    If IsDBNull(rs.Fields("jue_ap2").Value) OrElse (Format(DateTime.Parse(rs.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or inicio > ahora Or fin < ahora Then
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Fuerta Apert - activo 2 - dia 4 - " & cuenta_m0 & " -  num_part: " & num_part_m0)
                                End Try
                            End If
                            ' Friday window 2, using the vie_ap2 and vie_ci2 columns.
                            If day = 5 Then
                                Try
                                    If Not IsDBNull(rs.Fields("vie_ap2").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            inicio = Format(DateTime.Parse(rs.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("ret_ing_vie").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            inicio = Format(DateTime.Parse(RestarHoras(rs.Fields("vie_ap2").Value.ToString, rs.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("vie_ci2").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("vie_ci2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            fin = Format(DateTime.Parse(rs.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Here the outside result leads to True and the inside result
                                    ' falls through to False. There is no further jump.
                                    If IsDBNull(rs.Fields("vie_ap2").Value) OrElse (Format(DateTime.Parse(rs.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or inicio > ahora Or fin < ahora Then
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Fuerta Apert - activo 2 - dia 5 - " & cuenta_m0 & " -  num_part: " & num_part_m0)
                                End Try
                            End If
                            ' Saturday window 2, using the sab_ap2 and sab_ci2 columns.
                            If day = 6 Then
                                Try
                                    If Not IsDBNull(rs.Fields("sab_ap2").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            inicio = Format(DateTime.Parse(rs.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("ret_ing_sab").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            inicio = Format(DateTime.Parse(RestarHoras(rs.Fields("sab_ap2").Value.ToString, rs.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("sab_ci2").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("sab_ci2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            fin = Format(DateTime.Parse(rs.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Saturday window 2 uses the same strict comparisons. A time
                                    ' equal to sab_ap2 or sab_ci2 is inside.
                                    If IsDBNull(rs.Fields("sab_ap2").Value) OrElse (Format(DateTime.Parse(rs.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or inicio > ahora Or fin < ahora Then

                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Fuerta Apert - activo 2 - dia 6 - " & cuenta_m0 & " -  num_part: " & num_part_m0)
                                End Try
                            End If
                            ' Sunday window 2, using the dom_ap2 and dom_ci2 columns.
                            If day = 7 Then
                                Try
                                    If Not IsDBNull(rs.Fields("dom_ap2").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            inicio = Format(DateTime.Parse(rs.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("ret_ing_dom").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            inicio = Format(DateTime.Parse(RestarHoras(rs.Fields("dom_ap2").Value.ToString, rs.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("dom_ci2").Value) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("dom_ci2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            fin = Format(DateTime.Parse(rs.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' The same window 2 test applies to Sunday. Only the outside
                                    ' case returns True before the cleanup.
                                    If IsDBNull(rs.Fields("dom_ap2").Value) OrElse (Format(DateTime.Parse(rs.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or inicio > ahora Or fin < ahora Then

                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' The log text marks window 2 and day 7, so it can be told
                                    ' apart from the window 1 failure on Sunday.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Fuerta Apert - activo 2 - dia 7 - " & cuenta_m0 & " -  num_part: " & num_part_m0)
                                End Try
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' This catches failures outside the per-day handlers, such as a missing activo
                    ' field. The failure goes to the event log rather than to errors_log, and then
                    ' the cleanup runs and the function returns False.
                    Err.Clear()
                    eventlog_control.WriteEntry("Fuera de Apertura Total - " & ex.Message)
                End Try
            End If
            ' Every path that did not return earlier ends here. A State greater than zero means the
            ' recordset is still open and must be closed.
            If Not rs Is Nothing Then
                ' A State above zero means the recordset is still open. Calling Close on one that
                ' is already closed would raise an error.
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            ' False here covers no matching row, neither window active, a time inside window 2,
            ' and a failure caught by the handlers above.
            Return False
        Catch ex As Exception
            ' The outer handler catches failures from building the command or opening the
            ' recordset. It releases the recordset before logging.
            If Not rs Is Nothing Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            ' The message names only the function, not the account or partition, unlike the
            ' per-day logs.
            errors_log(ex.Message, "Servicio Eventos - Module2.0 - fuera_apert")
            Err.Clear()
            ' An error makes the function report not outside hours, so the caller never receives
            ' True on a failure.
            Return False
        End Try
    End Function

End Module
