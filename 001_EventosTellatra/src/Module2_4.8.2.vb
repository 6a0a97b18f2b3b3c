' Decides whether the current local time falls outside the opening hours stored in the horario
' table for one account and partition, and returns True only when it does. fuera_apert reads the
' first matching row through the module-level connection dbs. It picks today's columns from
' Weekday, with Monday as 1, and checks up to two daily shifts, switched on by activo1 and
' activo2. Shift 1 is tested first. The second shift is reached through the label when the time is
' past shift 1's closing, or when shift 1 is off or its check threw. Errors are logged and the
' check moves on, and any case that no rule claims ends with False.
Partial Module Module2_4
    ''' <summary>
    ''' Both arguments are placed in the SQL text. The result is True only from one of the explicit
    ''' Return True branches. No matching row, both shifts off, a time inside a shift, or a failure
    ''' outside the per-day blocks all end with False.
    ''' </summary>
    Private Function fuera_apert(ByVal cuenta_m4 As String, ByVal num_part_m4 As String) As Boolean
        Dim dbs_fuera_apert As ADODB.Recordset
        Try
            fuera_apert = False
            ' Weekday with FirstDayOfWeek.Monday numbers Monday 1 through Sunday 7. Because num is
            ' fixed for the whole call, at most one of the seven day blocks in each shift matches,
            ' even though they are separate If statements rather than ElseIf.
            Dim num As Integer = Weekday(Now, FirstDayOfWeek.Monday)
            Dim hora_ac As Date
            ' Formatting to HH:mm:ss drops the date, so CDate yields a Date that holds only the
            ' time of day on the default base date. The field times below are cut the same way, so
            ' every < and > compares clock times only. The UTC round trip lands back on local
            ' time. Example: at 14:05:30 on any day, hora_ac is the time 14:05:30.
            hora_ac = CDate(Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"))
TOmar_Dbs_fuera_apert:
            ' A new recordset is made on each call, and each Return below closes it and sets it to
            ' Nothing before leaving.
            dbs_fuera_apert = New ADODB.Recordset
            ' Each single quote in the values is doubled, so a value like a'b sits inside the
            ' literal as a''b. Only the first row returned is read; no MoveNext follows. The
            ' cursor is dynamic and read-only on the shared dbs connection.
            dbs_fuera_apert.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m4, "'", "''") & "' and num_part = '" & Replace(num_part_m4, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' With no row for this account and partition, every check is skipped and the cleanup
            ' returns False, so a partition without a schedule never counts as outside.
            If dbs_fuera_apert.EOF = False Then
                Try
                    ' hora_ap and hora_ci start at the default Date, which is midnight, and both
                    ' shifts share them. A shift-2 block overwrites them only when its own fields
                    ' are set, so otherwise the shift-1 value, or midnight, survives into the
                    ' shift-2 check.
                    Dim hora_ap As Date = Nothing
                    Dim hora_ci As Date = Nothing
                    ' dentro1 turns True only when today's shift-1 block finishes without
                    ' returning and without throwing. It is the one thing that stops the second
                    ' shift from being consulted.
                    Dim dentro1 As Boolean = False
                    ' Only the text True turns shift 1 on. A null or any other value skips all
                    ' seven shift-1 blocks, leaves dentro1 False and carries on to the label and
                    ' shift 2.
                    If IsDBNull(dbs_fuera_apert.Fields("activo1").Value) = False AndAlso dbs_fuera_apert.Fields("activo1").Value.ToString = "True" Then
                        If num = 1 Then
                            Try
                                ' A set opening time is kept with its date part dropped, so a
                                ' field stored with a date still gives only its clock time. A null
                                ' value, or one whose time is 00:00:00, leaves hora_ap at
                                ' midnight. Comparing the formatted text with 00:00:00 is how
                                ' midnight is treated as unset.
                                If IsDBNull(dbs_fuera_apert.Fields("lun_ap1").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Format returns text; assigning it to the Date variable
                                    ' converts it back implicitly to a time of day on the base
                                    ' date, which keeps it comparable with hora_ac.
                                    hora_ap = Format(DateTime.Parse(dbs_fuera_apert.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' When ret_ing_lun holds a non-midnight time, it overrides the
                                ' plain opening. hora_ap then becomes the RestarHoras result for
                                ' lun_ap1 and ret_ing_lun, formatted to HH:mm:ss. A Parse failure
                                ' here lands in the catch below.
                                If IsDBNull(dbs_fuera_apert.Fields("ret_ing_lun").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(RestarHoras(dbs_fuera_apert.Fields("lun_ap1").Value.ToString, dbs_fuera_apert.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                End If
                                ' A null or midnight closing leaves hora_ci at midnight. Midnight
                                ' is earlier than any later time of day, so the check below then
                                ' counts every moment after 00:00:00 as outside. Example: lun_ci1
                                ' unset at 10:00 gives 00:00:00 < 10:00:00.
                                If IsDBNull(dbs_fuera_apert.Fields("lun_ci1").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(dbs_fuera_apert.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Shift 1 counts as outside when its opening field is null or
                                ' 00:00:00, when the current time is before hora_ap, or when it is
                                ' after hora_ci. Example: with opening 08:00 and closing 13:00, an
                                ' event at 13:10 gives hora_ci < hora_ac and is outside. A shift
                                ' whose closing time is earlier than its opening time, such as
                                ' 22:00 to 06:00, makes one of the two comparisons true at every
                                ' moment. OrElse stops at a null opening field, so the Parse on
                                ' it does not run.
                                If IsDBNull(dbs_fuera_apert.Fields("lun_ap1").Value) = True OrElse Format(DateTime.Parse(dbs_fuera_apert.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap > hora_ac Or hora_ci < hora_ac Then
                                    ' Before returning True, a time past shift 1's closing is
                                    ' handed to shift 2 when activo2 is on. A time before hora_ap
                                    ' returns True at once, even with shift 2 active, because only
                                    ' hora_ci < hora_ac triggers the jump. Example: shift 1
                                    ' 08:00–13:00, shift 2 16:00–20:00. At 17:00 the code jumps
                                    ' and finds the time inside shift 2; at 14:00 it jumps and
                                    ' shift 2 returns True; at 07:00 it returns True here.
                                    If IsDBNull(dbs_fuera_apert.Fields("activo2").Value) = False AndAlso dbs_fuera_apert.Fields("activo2").Value.ToString = "True" Then
                                        If hora_ci < hora_ac Then
                                            ' The jump leaves this inner Try for the label inside
                                            ' the enclosing Try block. hora_ap and hora_ci keep
                                            ' their shift-1 values across it.
                                            GoTo almacena_380_lunes_activo_2
                                        End If
                                    End If
                                    ' The recordset is closed here because Return skips the common
                                    ' cleanup after the If.
                                    dbs_fuera_apert.Close()
                                    dbs_fuera_apert = Nothing
                                    Return True
                                End If
                                dentro1 = True
                            Catch ex As Exception
                                ' Err.Clear resets the VB Err object, which a Catch also fills. A
                                ' failure in one day's fields is logged with the day number and
                                ' the account. dentro1 stays False, so control goes on to shift 2
                                ' instead of ending the call.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - Fuerta Apert - activo 1 - dia 1 - " & cuenta_m4 & " -  num_part: " & num_part_m4)
                            End Try
                        End If

                        ' Same steps as num 1, reading the mar_ columns.
                        If num = 2 Then
                            Try
                                If IsDBNull(dbs_fuera_apert.Fields("mar_ap1").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(dbs_fuera_apert.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' The ret_ing_ column for a day is shared by both shifts:
                                ' ret_ing_mar also adjusts mar_ap2 in the shift-2 block, so one
                                ' value moves both of Tuesday's openings.
                                If IsDBNull(dbs_fuera_apert.Fields("ret_ing_mar").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(RestarHoras(dbs_fuera_apert.Fields("mar_ap1").Value.ToString, dbs_fuera_apert.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("mar_ci1").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(dbs_fuera_apert.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("mar_ap1").Value) = True OrElse Format(DateTime.Parse(dbs_fuera_apert.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap > hora_ac Or hora_ci < hora_ac Then
                                    If IsDBNull(dbs_fuera_apert.Fields("activo2").Value) = False AndAlso dbs_fuera_apert.Fields("activo2").Value.ToString = "True" Then
                                        If hora_ci < hora_ac Then
                                            GoTo almacena_380_lunes_activo_2
                                        End If
                                    End If
                                    dbs_fuera_apert.Close()
                                    dbs_fuera_apert = Nothing
                                    Return True
                                End If
                                dentro1 = True
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - Fuerta Apert - activo 1 - dia 2 - " & cuenta_m4 & " -  num_part: " & num_part_m4)
                            End Try
                        End If

                        If num = 3 Then
                            Try
                                If IsDBNull(dbs_fuera_apert.Fields("mie_ap1").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(dbs_fuera_apert.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("ret_ing_mie").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(RestarHoras(dbs_fuera_apert.Fields("mie_ap1").Value.ToString, dbs_fuera_apert.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("mie_ci1").Value) = False AndAlso dbs_fuera_apert.Fields("mie_ci1").Value.ToString <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(dbs_fuera_apert.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example with ret_ing_mie unset, mie_ap1 09:00 and mie_ci1 18:00.
                                ' At 18:00:00 exactly, neither hora_ap > hora_ac nor hora_ci <
                                ' hora_ac holds, so the boundary second counts as inside and
                                ' dentro1 is set. At 18:00:01 the time is outside.
                                If IsDBNull(dbs_fuera_apert.Fields("mie_ap1").Value) = True OrElse Format(DateTime.Parse(dbs_fuera_apert.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap > hora_ac Or hora_ci < hora_ac Then
                                    If IsDBNull(dbs_fuera_apert.Fields("activo2").Value) = False AndAlso dbs_fuera_apert.Fields("activo2").Value.ToString = "True" Then
                                        If hora_ci < hora_ac Then
                                            GoTo almacena_380_lunes_activo_2
                                        End If
                                    End If
                                    dbs_fuera_apert.Close()
                                    dbs_fuera_apert = Nothing
                                    Return True
                                End If
                                dentro1 = True
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - Fuerta Apert - activo 1 - dia 3 - " & cuenta_m4 & " -  num_part: " & num_part_m4)
                            End Try
                        End If

                        If num = 4 Then
                            Try
                                If IsDBNull(dbs_fuera_apert.Fields("jue_ap1").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(dbs_fuera_apert.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("ret_ing_jue").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(RestarHoras(dbs_fuera_apert.Fields("jue_ap1").Value.ToString, dbs_fuera_apert.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("jue_ci1").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(dbs_fuera_apert.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("jue_ap1").Value) = True OrElse Format(DateTime.Parse(dbs_fuera_apert.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap > hora_ac Or hora_ci < hora_ac Then
                                    If IsDBNull(dbs_fuera_apert.Fields("activo2").Value) = False AndAlso dbs_fuera_apert.Fields("activo2").Value.ToString = "True" Then
                                        If hora_ci < hora_ac Then
                                            GoTo almacena_380_lunes_activo_2
                                        End If
                                    End If
                                    dbs_fuera_apert.Close()
                                    dbs_fuera_apert = Nothing
                                    Return True
                                End If
                                dentro1 = True
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - Fuerta Apert - activo 1 - dia 4 - " & cuenta_m4 & " -  num_part: " & num_part_m4)
                            End Try
                        End If

                        ' An opening of 00:00:00 in vie_ap1 is treated like a null. The second
                        ' term of the check below is then true, so a zero opening marks Friday's
                        ' whole shift 1 as outside, whatever vie_ci1 holds.
                        If num = 5 Then
                            Try
                                If IsDBNull(dbs_fuera_apert.Fields("vie_ap1").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(dbs_fuera_apert.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("ret_ing_vie").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(RestarHoras(dbs_fuera_apert.Fields("vie_ap1").Value.ToString, dbs_fuera_apert.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("vie_ci1").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(dbs_fuera_apert.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("vie_ap1").Value) = True OrElse Format(DateTime.Parse(dbs_fuera_apert.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap > hora_ac Or hora_ci < hora_ac Then
                                    If IsDBNull(dbs_fuera_apert.Fields("activo2").Value) = False AndAlso dbs_fuera_apert.Fields("activo2").Value.ToString = "True" Then
                                        If hora_ci < hora_ac Then
                                            GoTo almacena_380_lunes_activo_2
                                        End If
                                    End If
                                    dbs_fuera_apert.Close()
                                    dbs_fuera_apert = Nothing
                                    Return True
                                End If
                                dentro1 = True
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - Fuerta Apert - activo 1 - dia 5 - " & cuenta_m4 & " -  num_part: " & num_part_m4)
                            End Try
                        End If

                        ' If activo1 is on but sab_ap1 is null, shift 1 is outside at any time.
                        ' With activo2 on and sab_ci1 also unset, hora_ci stays at midnight, so
                        ' the jump is taken for any time after 00:00:00 and Saturday's answer then
                        ' comes from shift 2. With sab_ci1 at 18:00 and the time 10:00, no jump
                        ' happens and True is returned.
                        If num = 6 Then
                            Try
                                If IsDBNull(dbs_fuera_apert.Fields("sab_ap1").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(dbs_fuera_apert.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("ret_ing_sab").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(RestarHoras(dbs_fuera_apert.Fields("sab_ap1").Value.ToString, dbs_fuera_apert.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("sab_ci1").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(dbs_fuera_apert.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("sab_ap1").Value) = True OrElse Format(DateTime.Parse(dbs_fuera_apert.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap > hora_ac Or hora_ci < hora_ac Then
                                    If IsDBNull(dbs_fuera_apert.Fields("activo2").Value) = False AndAlso dbs_fuera_apert.Fields("activo2").Value.ToString = "True" Then
                                        If hora_ci < hora_ac Then
                                            GoTo almacena_380_lunes_activo_2
                                        End If
                                    End If
                                    dbs_fuera_apert.Close()
                                    dbs_fuera_apert = Nothing
                                    Return True
                                End If
                                dentro1 = True
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - Fuerta Apert - activo 1 - dia 6 - " & cuenta_m4 & " -  num_part: " & num_part_m4)
                            End Try
                        End If

                        ' Sunday is num 7 because the week numbering starts on Monday.
                        If num = 7 Then
                            Try
                                If IsDBNull(dbs_fuera_apert.Fields("dom_ap1").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(dbs_fuera_apert.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("ret_ing_dom").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(RestarHoras(dbs_fuera_apert.Fields("dom_ap1").Value.ToString, dbs_fuera_apert.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("dom_ci1").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(dbs_fuera_apert.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("dom_ap1").Value) = True OrElse Format(DateTime.Parse(dbs_fuera_apert.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap > hora_ac Or hora_ci < hora_ac Then
                                    If IsDBNull(dbs_fuera_apert.Fields("activo2").Value) = False AndAlso dbs_fuera_apert.Fields("activo2").Value.ToString = "True" Then
                                        If hora_ci < hora_ac Then
                                            GoTo almacena_380_lunes_activo_2
                                        End If
                                    End If
                                    dbs_fuera_apert.Close()
                                    dbs_fuera_apert = Nothing
                                    Return True
                                End If
                                dentro1 = True
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - Fuerta Apert - activo 1- dia 7 - " & cuenta_m4 & " -  num_part: " & num_part_m4)
                            End Try
                        End If
                    End If
                    ' Now inside today's first shift is inside hours; the second shift is not
                    ' consulted.
                    If dentro1 Then
                        ' This is the only False returned before the label, and only today's block
                        ' can set dentro1.
                        dbs_fuera_apert.Close()
                        dbs_fuera_apert = Nothing
                        Return False
                    End If

' Reached by the GoTo from any day's shift-1 block, or by continuing past the shift-1 blocks when
' shift 1 is off or its check failed.
almacena_380_lunes_activo_2:

                    ' activo2 is read again because the label is also reached without the GoTo,
                    ' when shift 1 was off or threw. With activo2 off, control drops to the
                    ' cleanup and the call returns False.
                    If IsDBNull(dbs_fuera_apert.Fields("activo2").Value) = False AndAlso dbs_fuera_apert.Fields("activo2").Value.ToString = "True" Then
                        If num = 1 Then
                            Try
                                ' Shift 2 repeats the shift-1 steps on the _ap2 and _ci2 columns.
                                ' A set field overwrites the shared variable; an unset one leaves
                                ' the earlier value in place.
                                If IsDBNull(dbs_fuera_apert.Fields("lun_ap2").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(dbs_fuera_apert.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' ret_ing_lun is the same column used for shift 1, so one
                                ' adjustment applies to both of Monday's openings.
                                If IsDBNull(dbs_fuera_apert.Fields("ret_ing_lun").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(RestarHoras(dbs_fuera_apert.Fields("lun_ap2").Value.ToString, dbs_fuera_apert.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("lun_ci2").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(dbs_fuera_apert.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' There is no further jump: failing this check returns True, and
                                ' passing it falls through the remaining num blocks to the
                                ' cleanup, which returns False. Example: arriving by GoTo after a
                                ' 13:00 shift-1 closing, with lun_ap2 16:00 and lun_ci2 unset,
                                ' hora_ci is still 13:00. At 17:00 hora_ci < hora_ac holds and the
                                ' call returns True.
                                If IsDBNull(dbs_fuera_apert.Fields("lun_ap2").Value) = True OrElse Format(DateTime.Parse(dbs_fuera_apert.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap > hora_ac Or hora_ci < hora_ac Then
                                    dbs_fuera_apert.Close()
                                    dbs_fuera_apert = Nothing
                                    Return True
                                End If
                            Catch ex As Exception
                                ' A failure here is logged and the call then ends with False, so
                                ' an unreadable shift-2 field makes the time count as inside.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - Fuerta Apert - activo 2 - dia 1 - " & cuenta_m4 & " -  num_part: " & num_part_m4)
                            End Try
                        End If

                        If num = 2 Then
                            Try
                                If IsDBNull(dbs_fuera_apert.Fields("mar_ap2").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(dbs_fuera_apert.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("ret_ing_mar").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(RestarHoras(dbs_fuera_apert.Fields("mar_ap2").Value.ToString, dbs_fuera_apert.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("mar_ci2").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(dbs_fuera_apert.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example with ret_ing_mar unset, mar_ap2 16:00 and mar_ci2 20:00:
                                ' at 15:59 hora_ap > hora_ac holds and True is returned; at 16:30
                                ' neither comparison holds and the result is False.
                                If IsDBNull(dbs_fuera_apert.Fields("mar_ap2").Value) = True OrElse Format(DateTime.Parse(dbs_fuera_apert.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap > hora_ac Or hora_ci < hora_ac Then
                                    dbs_fuera_apert.Close()
                                    dbs_fuera_apert = Nothing
                                    Return True
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - Fuerta Apert - activo 2 - dia 2 - " & cuenta_m4 & " -  num_part: " & num_part_m4)
                            End Try
                        End If

                        If num = 3 Then
                            Try
                                If IsDBNull(dbs_fuera_apert.Fields("mie_ap2").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(dbs_fuera_apert.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("ret_ing_mie").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(RestarHoras(dbs_fuera_apert.Fields("mie_ap2").Value.ToString, dbs_fuera_apert.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("mie_ci2").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(dbs_fuera_apert.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' When the label is reached because activo1 is off, hora_ap and
                                ' hora_ci are still midnight, so only mie_ap2 and mie_ci2 decide.
                                ' An unset mie_ci2 then leaves midnight in place and makes any
                                ' later time outside.
                                If IsDBNull(dbs_fuera_apert.Fields("mie_ap2").Value) = True OrElse Format(DateTime.Parse(dbs_fuera_apert.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap > hora_ac Or hora_ci < hora_ac Then
                                    dbs_fuera_apert.Close()
                                    dbs_fuera_apert = Nothing
                                    Return True
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - Fuerta Apert - activo 2 - dia 3 - " & cuenta_m4 & " -  num_part: " & num_part_m4)
                            End Try
                        End If

                        If num = 4 Then
                            Try
                                If IsDBNull(dbs_fuera_apert.Fields("jue_ap2").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(dbs_fuera_apert.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("ret_ing_jue").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(RestarHoras(dbs_fuera_apert.Fields("jue_ap2").Value.ToString, dbs_fuera_apert.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("jue_ci2").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(dbs_fuera_apert.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("jue_ap2").Value) = True OrElse Format(DateTime.Parse(dbs_fuera_apert.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap > hora_ac Or hora_ci < hora_ac Then
                                    dbs_fuera_apert.Close()
                                    dbs_fuera_apert = Nothing
                                    Return True
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - Fuerta Apert - activo 2 - dia 4 - " & cuenta_m4 & " -  num_part: " & num_part_m4)
                            End Try
                        End If

                        If num = 5 Then
                            Try
                                If IsDBNull(dbs_fuera_apert.Fields("vie_ap2").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(dbs_fuera_apert.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("ret_ing_vie").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(RestarHoras(dbs_fuera_apert.Fields("vie_ap2").Value.ToString, dbs_fuera_apert.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("vie_ci2").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(dbs_fuera_apert.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' If vie_ap2 is unset, the first two terms already give True, so a
                                ' shift-1 opening still held in hora_ap never affects this result.
                                If IsDBNull(dbs_fuera_apert.Fields("vie_ap2").Value) = True OrElse Format(DateTime.Parse(dbs_fuera_apert.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap > hora_ac Or hora_ci < hora_ac Then
                                    dbs_fuera_apert.Close()
                                    dbs_fuera_apert = Nothing
                                    Return True
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - Fuerta Apert - activo 2 - dia 5 - " & cuenta_m4 & " -  num_part: " & num_part_m4)
                            End Try
                        End If

                        If num = 6 Then
                            Try
                                If IsDBNull(dbs_fuera_apert.Fields("sab_ap2").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(dbs_fuera_apert.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' If ret_ing_sab is set, hora_ap comes from RestarHoras on sab_ap2
                                ' even when sab_ap2 is unset. The null-or-midnight test on sab_ap2
                                ' below still decides the result in that case.
                                If IsDBNull(dbs_fuera_apert.Fields("ret_ing_sab").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(RestarHoras(dbs_fuera_apert.Fields("sab_ap2").Value.ToString, dbs_fuera_apert.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("sab_ci2").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(dbs_fuera_apert.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("sab_ap2").Value) = True OrElse Format(DateTime.Parse(dbs_fuera_apert.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap > hora_ac Or hora_ci < hora_ac Then
                                    dbs_fuera_apert.Close()
                                    dbs_fuera_apert = Nothing
                                    Return True
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - Fuerta Apert - activo 2 - dia 6 - " & cuenta_m4 & " -  num_part: " & num_part_m4)
                            End Try
                        End If

                        If num = 7 Then
                            Try
                                If IsDBNull(dbs_fuera_apert.Fields("dom_ap2").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(dbs_fuera_apert.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("ret_ing_dom").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(RestarHoras(dbs_fuera_apert.Fields("dom_ap2").Value.ToString, dbs_fuera_apert.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("dom_ci2").Value) = False AndAlso Format(DateTime.Parse(dbs_fuera_apert.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(dbs_fuera_apert.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(dbs_fuera_apert.Fields("dom_ap2").Value) = True OrElse Format(DateTime.Parse(dbs_fuera_apert.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap > hora_ac Or hora_ci < hora_ac Then
                                    dbs_fuera_apert.Close()
                                    dbs_fuera_apert = Nothing
                                    Return True
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - Fuerta Apert - activo 2 - dia 7 - " & cuenta_m4 & " -  num_part: " & num_part_m4)
                            End Try
                        End If

                    End If
                Catch ex As Exception
                    ' Errors outside the per-day blocks, such as while reading activo1 or activo2,
                    ' go to the event log through eventlog_control rather than errors_log. The
                    ' call then returns False through the cleanup below.
                    Err.Clear()
                    eventlog_control.WriteEntry("Fuera de Apertura Total - " & ex.Message)
                End Try
            End If
            ' Reached by every path that did not return early: no row, a time inside a shift,
            ' shifts switched off, or a logged error. State > 0 means the recordset is still open,
            ' and ADO raises an error when Close is called on a closed recordset, so it is closed
            ' only then.
            If dbs_fuera_apert Is Nothing = False Then
                If dbs_fuera_apert.State > 0 Then
                    dbs_fuera_apert.Close()
                End If
                dbs_fuera_apert = Nothing
            End If
            ' No branch reported outside by this point, so the result is False.
            fuera_apert = False
        Catch ex As Exception
            ' The outer handler repeats the open-state guarded cleanup, then logs under the
            ' function name. Such failures, including one in Open itself, give the caller False.
            If dbs_fuera_apert Is Nothing = False Then
                If dbs_fuera_apert.State > 0 Then dbs_fuera_apert.Close()
                dbs_fuera_apert = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - fuera_apert")
            Err.Clear()
            fuera_apert = False
        End Try
    End Function

End Module
