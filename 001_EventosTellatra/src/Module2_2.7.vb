''' <summary>
''' Only code inside Module2_2 can call fuera_apert, because the function is declared Private and a
''' module's private members are not visible elsewhere.
''' </summary>
Module Module2_2

    'FUNCION PARA VALIDAR SI EL EVENTO DE APERTURA ES FUERA DE HORARIO
    Private Function fuera_apert(ByVal cuenta_m2 As String, ByVal num_part_m2 As String) As Boolean
        ' Declared outside the Try so that the outer Catch can still see the recordset and close
        ' it when an error is raised after it was opened.
        Dim rs_fdh As ADODB.Recordset
        Try
            ' The default result is False; the function returns True only through one of the Exit
            ' Function branches below, each of which sets it first.
            fuera_apert = False
            ' With Monday as the first day, Weekday yields 1 for Monday through 7 for Sunday, and
            ' that number picks which day's columns are read, for example 3 selects the mie_
            ' fields.
            Dim d As Integer = Weekday(Now, FirstDayOfWeek.Monday)
            Dim asr As Date = Now.ToUniversalTime
            ' Converting the UTC value back to local time and formatting it as HH:mm:ss drops the
            ' date, so ahora holds only the current local clock time, for example 16:05:00 on the
            ' default date.
            Dim ahora As Date = Format(asr.ToLocalTime, "HH:mm:ss")

            ' The command and recordset pair reads the schedule row for this account and partition
            ' through the shared dbs connection.
            rs_fdh = New ADODB.Recordset
            Dim cmd_fdh As New ADODB.Command
            cmd_fdh.ActiveConnection = dbs
            cmd_fdh.CommandText = "select * from horario where cuenta_mst = ? and num_part = ?"
            ' Each parameter length is at least 1, because Len returns 0 for an empty string or
            ' Nothing, and If(cuenta_m2, "") sends an empty string in place of Nothing.
            cmd_fdh.Parameters.Append(cmd_fdh.CreateParameter("cuenta_mst", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(cuenta_m2)), If(cuenta_m2, "")))
            cmd_fdh.Parameters.Append(cmd_fdh.CreateParameter("num_part", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(num_part_m2)), If(num_part_m2, "")))
            ' The recordset is opened read-only from the command; its field values are read
            ' repeatedly by name below, so it must stay open until the result is known.
            rs_fdh.Open(cmd_fdh, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' Only the first matching row is used, because there is no MoveNext; when no row
            ' matches, the function skips all checks and returns False.
            If rs_fdh.EOF = False Then
                Try
                    ' A Date set to Nothing is 00:00:00 on the default date, so any bound that is
                    ' never assigned below acts as midnight in the comparisons.
                    Dim hora_inicio1 As Date = Nothing
                    Dim hora_fin1 As Date = Nothing
                    Dim dentro1 As Boolean = False

                    ' An activo1 value that is null or does not read "True" skips every window-1
                    ' check, and execution continues straight to the evaluar2 label, where only
                    ' window 2 can decide the result.
                    If IsDBNull(rs_fdh.Fields("activo1").Value) = False AndAlso rs_fdh.Fields("activo1").Value.ToString = "True" Then
                        'ACTIVO 1 LUNES
                        If d = 1 Then
                            ' Any parse error in the Monday window-1 checks is caught by this Try,
                            ' logged with the day number, and evaluation continues with the
                            ' window-2 section.
                            Try
                                ' An opening time that is non-null and not midnight becomes the
                                ' window start; a null or 00:00:00 value leaves hora_inicio1 at
                                ' midnight. Comparing formatted strings keeps any date part stored
                                ' with the time out of the midnight test.
                                If IsDBNull(rs_fdh.Fields("lun_ap1").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Assigning the HH:mm:ss string to a Date keeps only the time
                                    ' of day, on the same default date as ahora, so every later
                                    ' comparison is a clock comparison within one day.
                                    hora_inicio1 = Format(DateTime.Parse(rs_fdh.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' When Monday's entry tolerance is non-null and non-zero, the
                                ' start is replaced by the value RestarHoras returns for the
                                ' opening time and that tolerance, overriding the plain opening
                                ' time set just above.
                                If IsDBNull(rs_fdh.Fields("ret_ing_lun").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio1 = Format(DateTime.Parse(RestarHoras(rs_fdh.Fields("lun_ap1").Value.ToString, rs_fdh.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                End If

                                ' A closing time that is null or midnight is not read, so
                                ' hora_fin1 stays at 00:00:00, and the hora_fin1 < ahora test
                                ' below then holds for any time after midnight.
                                If IsDBNull(rs_fdh.Fields("lun_ci1").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin1 = Format(DateTime.Parse(rs_fdh.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' The event is outside window 1 when there is no opening time, the
                                ' opening time is midnight, the start is later than now, or the
                                ' close is earlier than now. Example: a window from 08:00 to 13:00
                                ' with ahora at 07:00 gives start > now, so the condition holds;
                                ' with ahora at 10:00 none of the tests hold.
                                If IsDBNull(rs_fdh.Fields("lun_ap1").Value) OrElse Format(DateTime.Parse(rs_fdh.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio1 > ahora Or hora_fin1 < ahora Then
                                    'EVALUCAION DE EVENTOS EN ACTIVO 2
                                    If IsDBNull(rs_fdh.Fields("activo2").Value) = False AndAlso rs_fdh.Fields("activo2").Value.ToString = "True" AndAlso hora_fin1 < ahora Then 'SI EL EVENTO ESTA FUERA DE APERTURA EN EL ACTIVO 2 significa que esta dentro del activo 1
                                        ' Only an event after window 1's close, on a schedule with
                                        ' window 2 active, goes on to the window-2 check. Example:
                                        ' a window from 08:00 to 13:00 with ahora at 16:00 jumps;
                                        ' ahora at 07:00 is before the start, so it falls through
                                        ' and returns True.
                                        GoTo evaluar2
                                    End If
                                    ' The recordset is closed here because Exit Function bypasses
                                    ' the cleanup at the end of the method.
                                    rs_fdh.Close()
                                    rs_fdh = Nothing
                                    ' Reaching this line means window 1 rejected the event and
                                    ' window 2 was not consulted, so the result is True.
                                    fuera_apert = True
                                    Exit Function
                                End If
                                dentro1 = True
                            Catch ex As Exception
                                ' A failure, such as a stored value that DateTime.Parse cannot
                                ' read, is recorded with account, partition and day 1; the
                                ' function does not stop, and the window-2 section still runs.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 1 - dia 1 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                            End Try
                        End If
                        'ACTIVO 1 MARTES
                        If d = 2 Then
                            ' The Tuesday block repeats the Monday logic, using the mar_ap1,
                            ' mar_ci1 and ret_ing_mar columns.
                            Try
                                If IsDBNull(rs_fdh.Fields("mar_ap1").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Example: a mar_ap1 of 09:00:00 sets the start to 09:00
                                    ' unless a Tuesday tolerance replaces it on the next step.
                                    hora_inicio1 = Format(DateTime.Parse(rs_fdh.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_fdh.Fields("ret_ing_mar").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' The Tuesday tolerance is applied to the window-1 opening
                                    ' time; the same ret_ing_mar column is applied again to
                                    ' mar_ap2 in the window-2 section.
                                    hora_inicio1 = Format(DateTime.Parse(RestarHoras(rs_fdh.Fields("mar_ap1").Value.ToString, rs_fdh.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                End If

                                If IsDBNull(rs_fdh.Fields("mar_ci1").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin1 = Format(DateTime.Parse(rs_fdh.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' Example: a window from 09:00 to 14:00 with ahora at 14:30 gives
                                ' hora_fin1 < ahora, so the event is outside window 1 and may
                                ' still be inside window 2.
                                If IsDBNull(rs_fdh.Fields("mar_ap1").Value) OrElse Format(DateTime.Parse(rs_fdh.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio1 > ahora Or hora_fin1 < ahora Then
                                    'EVALUCAION DE EVENTOS EN ACTIVO 2
                                    If IsDBNull(rs_fdh.Fields("activo2").Value) = False AndAlso rs_fdh.Fields("activo2").Value.ToString = "True" AndAlso hora_fin1 < ahora Then 'SI EL EVENTO ESTA FUERA DE APERTURA EN EL ACTIVO 2 significa que esta dentro del activo 1
                                        ' The jump passes over the remaining day blocks; none of
                                        ' them could match anyway, since d has only one value.
                                        GoTo evaluar2
                                    End If
                                    rs_fdh.Close()
                                    rs_fdh = Nothing
                                    ' Before the start, or after the close with no window 2
                                    ' active, the Tuesday result is True.
                                    fuera_apert = True
                                    Exit Function
                                End If
                                dentro1 = True
                            Catch ex As Exception
                                ' A Tuesday parse failure is logged as day 2, and execution
                                ' carries on to evaluar2.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 1 - dia 2 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                            End Try
                        End If
                        'ACTIVO 1 MIERCOLES
                        If d = 3 Then
                            ' The Wednesday block follows the same sequence with the mie_ columns:
                            ' opening time, tolerance, close, then the range test.
                            Try
                                If IsDBNull(rs_fdh.Fields("mie_ap1").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio1 = Format(DateTime.Parse(rs_fdh.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_fdh.Fields("ret_ing_mie").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio1 = Format(DateTime.Parse(RestarHoras(rs_fdh.Fields("mie_ap1").Value.ToString, rs_fdh.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                End If

                                ' Here the raw stored text of mie_ci1 is compared with "00:00:00",
                                ' rather than its re-formatted value as on the other days, so only
                                ' text that already reads exactly 00:00:00 counts as an unset
                                ' close.
                                If IsDBNull(rs_fdh.Fields("mie_ci1").Value) = False AndAlso rs_fdh.Fields("mie_ci1").Value.ToString <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin1 = Format(DateTime.Parse(rs_fdh.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' Example: a window from 08:00 to 12:00 with ahora at 11:59 passes
                                ' every test, so no value is returned here and execution continues
                                ' past the remaining day blocks.
                                If IsDBNull(rs_fdh.Fields("mie_ap1").Value) OrElse Format(DateTime.Parse(rs_fdh.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio1 > ahora Or hora_fin1 < ahora Then
                                    'EVALUCAION DE EVENTOS EN ACTIVO 2
                                    If IsDBNull(rs_fdh.Fields("activo2").Value) = False AndAlso rs_fdh.Fields("activo2").Value.ToString = "True" AndAlso hora_fin1 < ahora Then 'SI EL EVENTO ESTA FUERA DE APERTURA EN EL ACTIVO 2 significa que esta dentro del activo 1
                                        ' Jumping leaves hora_inicio1 and hora_fin1 holding
                                        ' Wednesday's window-1 values until the window-2 block
                                        ' overwrites them.
                                        GoTo evaluar2
                                    End If
                                    rs_fdh.Close()
                                    rs_fdh = Nothing
                                    ' Reaching this line means Wednesday window 1 rejected the
                                    ' event and window 2 was not consulted, so the result is True.
                                    fuera_apert = True
                                    Exit Function
                                End If
                                dentro1 = True
                            Catch ex As Exception
                                ' A Wednesday failure is logged as day 3 without ending the check.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 1 - dia 3 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                            End Try
                        End If
                        'ACTIVO 1 JUEVES
                        If d = 4 Then
                            ' The Thursday block uses the jue_ap1, jue_ci1 and ret_ing_jue
                            ' columns, in the same order as Monday.
                            Try
                                If IsDBNull(rs_fdh.Fields("jue_ap1").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio1 = Format(DateTime.Parse(rs_fdh.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_fdh.Fields("ret_ing_jue").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' The tolerance result must be parseable by DateTime.Parse; if
                                    ' it is not, the Catch below logs day 4 and the window-1 test
                                    ' is skipped.
                                    hora_inicio1 = Format(DateTime.Parse(RestarHoras(rs_fdh.Fields("jue_ap1").Value.ToString, rs_fdh.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                End If

                                If IsDBNull(rs_fdh.Fields("jue_ci1").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin1 = Format(DateTime.Parse(rs_fdh.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' A jue_ap1 of 00:00:00 is treated like a missing opening, so the
                                ' event counts as outside window 1 whatever the current time.
                                If IsDBNull(rs_fdh.Fields("jue_ap1").Value) OrElse Format(DateTime.Parse(rs_fdh.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio1 > ahora Or hora_fin1 < ahora Then
                                    'EVALUCAION DE EVENTOS EN ACTIVO 2
                                    If IsDBNull(rs_fdh.Fields("activo2").Value) = False AndAlso rs_fdh.Fields("activo2").Value.ToString = "True" AndAlso hora_fin1 < ahora Then 'SI EL EVENTO ESTA FUERA DE APERTURA EN EL ACTIVO 2 significa que esta dentro del activo 1
                                        ' The jump to window 2 happens only when ahora is past the
                                        ' close; an event before the start is never checked
                                        ' against window 2.
                                        GoTo evaluar2
                                    End If
                                    rs_fdh.Close()
                                    rs_fdh = Nothing
                                    ' Reaching this line means Thursday window 1 rejected the
                                    ' event and window 2 was not consulted, so the result is True.
                                    fuera_apert = True
                                    Exit Function
                                End If
                                dentro1 = True
                            Catch ex As Exception
                                ' A Thursday failure is logged as day 4, and execution carries on
                                ' to evaluar2.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 1 - dia 4 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                            End Try
                        End If
                        'ACTIVO 1 VIERNES
                        If d = 5 Then
                            ' The Friday block applies the same checks to the vie_ columns.
                            Try
                                If IsDBNull(rs_fdh.Fields("vie_ap1").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio1 = Format(DateTime.Parse(rs_fdh.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_fdh.Fields("ret_ing_vie").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' A non-zero ret_ing_vie always wins over the plain opening
                                    ' time set above, because it is assigned later.
                                    hora_inicio1 = Format(DateTime.Parse(RestarHoras(rs_fdh.Fields("vie_ap1").Value.ToString, rs_fdh.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                End If

                                If IsDBNull(rs_fdh.Fields("vie_ci1").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin1 = Format(DateTime.Parse(rs_fdh.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' Example: a window from 07:30 to 18:00 with ahora at 18:00:00 is
                                ' inside, because the test is strictly less than; at 18:00:01 it
                                ' is outside.
                                If IsDBNull(rs_fdh.Fields("vie_ap1").Value) OrElse Format(DateTime.Parse(rs_fdh.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio1 > ahora Or hora_fin1 < ahora Then
                                    'EVALUCAION DE EVENTOS EN ACTIVO 2
                                    If IsDBNull(rs_fdh.Fields("activo2").Value) = False AndAlso rs_fdh.Fields("activo2").Value.ToString = "True" AndAlso hora_fin1 < ahora Then 'SI EL EVENTO ESTA FUERA DE APERTURA EN EL ACTIVO 2 significa que esta dentro del activo 1
                                        ' This jump and the ordinary fall-through after the day
                                        ' blocks both reach the same label.
                                        GoTo evaluar2
                                    End If
                                    rs_fdh.Close()
                                    rs_fdh = Nothing
                                    ' Reaching this line means Friday window 1 rejected the event
                                    ' and window 2 was not consulted, so the result is True.
                                    fuera_apert = True
                                    Exit Function
                                End If
                                dentro1 = True
                            Catch ex As Exception
                                ' A Friday failure is logged as day 5, without ending the check.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 1 - dia 5 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                            End Try
                        End If
                        'ACTIVO 1 SABADO
                        If d = 6 Then
                            ' The Saturday block uses the sab_ columns; a schedule that leaves
                            ' Saturday's opening null makes any Saturday event count as outside
                            ' window 1.
                            Try
                                If IsDBNull(rs_fdh.Fields("sab_ap1").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio1 = Format(DateTime.Parse(rs_fdh.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_fdh.Fields("ret_ing_sab").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' The opening and tolerance are passed to RestarHoras as text,
                                    ' taken from the field values with ToString.
                                    hora_inicio1 = Format(DateTime.Parse(RestarHoras(rs_fdh.Fields("sab_ap1").Value.ToString, rs_fdh.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                End If

                                If IsDBNull(rs_fdh.Fields("sab_ci1").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin1 = Format(DateTime.Parse(rs_fdh.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' All four tests are joined with Or, so each one is evaluated,
                                ' including the parse of sab_ap1, even when an earlier test is
                                ' already true.
                                If IsDBNull(rs_fdh.Fields("sab_ap1").Value) OrElse Format(DateTime.Parse(rs_fdh.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio1 > ahora Or hora_fin1 < ahora Then
                                    'EVALUCAION DE EVENTOS EN ACTIVO 2
                                    If IsDBNull(rs_fdh.Fields("activo2").Value) = False AndAlso rs_fdh.Fields("activo2").Value.ToString = "True" AndAlso hora_fin1 < ahora Then 'SI EL EVENTO ESTA FUERA DE APERTURA EN EL ACTIVO 2 significa que esta dentro del activo 1
                                        ' Saturday events past the window-1 close continue to the
                                        ' window-2 section when activo2 reads "True".
                                        GoTo evaluar2
                                    End If
                                    rs_fdh.Close()
                                    rs_fdh = Nothing
                                    ' Reaching this line means Saturday window 1 rejected the
                                    ' event and window 2 was not consulted, so the result is True.
                                    fuera_apert = True
                                    Exit Function
                                End If
                                dentro1 = True
                            Catch ex As Exception
                                ' A Saturday failure is logged as day 6, and execution carries on
                                ' to evaluar2.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 1 - dia 6 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                            End Try
                        End If
                        'ACTIVO 1 DOMINGO
                        If d = 7 Then
                            ' The Sunday block closes the window-1 section, using the dom_
                            ' columns.
                            Try
                                If IsDBNull(rs_fdh.Fields("dom_ap1").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio1 = Format(DateTime.Parse(rs_fdh.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_fdh.Fields("ret_ing_dom").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Sunday's tolerance comes from ret_ing_dom, and the same
                                    ' value is applied to dom_ap2 further down.
                                    hora_inicio1 = Format(DateTime.Parse(RestarHoras(rs_fdh.Fields("dom_ap1").Value.ToString, rs_fdh.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                End If

                                If IsDBNull(rs_fdh.Fields("dom_ci1").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin1 = Format(DateTime.Parse(rs_fdh.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' Example: a Sunday window from 10:00 to 14:00 with ahora at 09:00
                                ' puts the event before the start, so the result is True
                                ' regardless of window 2.
                                If IsDBNull(rs_fdh.Fields("dom_ap1").Value) OrElse Format(DateTime.Parse(rs_fdh.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio1 > ahora Or hora_fin1 < ahora Then
                                    'EVALUCAION DE EVENTOS EN ACTIVO 2
                                    If IsDBNull(rs_fdh.Fields("activo2").Value) = False AndAlso rs_fdh.Fields("activo2").Value.ToString = "True" AndAlso hora_fin1 < ahora Then 'SI EL EVENTO ESTA FUERA DE APERTURA EN EL ACTIVO 2 significa que esta dentro del activo 1
                                        ' The jump to window 2 happens only when ahora is past the
                                        ' close and activo2 reads "True".
                                        GoTo evaluar2
                                    End If
                                    rs_fdh.Close()
                                    rs_fdh = Nothing
                                    ' Reaching this line means Sunday window 1 rejected the event
                                    ' and window 2 was not consulted, so the result is True.
                                    fuera_apert = True
                                    Exit Function
                                End If
                                dentro1 = True
                            Catch ex As Exception
                                ' A Sunday failure is logged as day 7, and execution carries on to
                                ' evaluar2.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 1- dia 7 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                            End Try
                        End If
                    End If
                    ' A time inside today's window 1 is inside hours; window 2 is not consulted.
                    If dentro1 Then
                        rs_fdh.Close()
                        rs_fdh = Nothing
                        Exit Function
                    End If
' Execution reaches this label both through the GoTo and by running past the end of the window-1
' section when window 1 is off or its check failed, so window 2 is then checked whenever activo2
' reads "True".
evaluar2:
                    ' When activo2 is null or not "True", nothing below runs, and the function
                    ' reaches the final cleanup and returns False.
                    If IsDBNull(rs_fdh.Fields("activo2").Value) = False AndAlso rs_fdh.Fields("activo2").Value.ToString = "True" Then
                        'ACTIVO 2 LUNES
                        If d = 1 Then
                            ' The window-2 blocks reuse hora_inicio1 and hora_fin1 and do not
                            ' reset them first, so a bound that is not reassigned keeps its
                            ' previous value.
                            Try
                                If IsDBNull(rs_fdh.Fields("lun_ap2").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Example: a lun_ap2 of 15:00:00 makes 15:00 the window-2
                                    ' start for Monday.
                                    hora_inicio1 = Format(DateTime.Parse(rs_fdh.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_fdh.Fields("ret_ing_lun").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' The same Monday tolerance that shifted window 1 is applied
                                    ' to the window-2 opening time.
                                    hora_inicio1 = Format(DateTime.Parse(RestarHoras(rs_fdh.Fields("lun_ap2").Value.ToString, rs_fdh.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                End If

                                If IsDBNull(rs_fdh.Fields("lun_ci2").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' A Monday window-2 close that is null or midnight is not
                                    ' read, so hora_fin1 keeps whatever value it already held.
                                    hora_fin1 = Format(DateTime.Parse(rs_fdh.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                ' Window 2 gives the final answer: any test that holds returns
                                ' True. Example: a window from 15:00 to 19:00 with ahora at 16:00
                                ' fails every test and falls through to return False.
                                If IsDBNull(rs_fdh.Fields("lun_ap2").Value) OrElse Format(DateTime.Parse(rs_fdh.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio1 > ahora Or hora_fin1 < ahora Then
                                    ' The recordset is released before leaving, because the common
                                    ' cleanup is skipped.
                                    rs_fdh.Close()
                                    rs_fdh = Nothing
                                    fuera_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                ' A Monday window-2 failure is logged with "activo 2 - dia 1", and
                                ' the function then returns False from the final cleanup.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 2 - dia 1 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                            End Try
                        End If
                        'ACTIVO 2 MARTES
                        If d = 2 Then
                            ' The Tuesday window-2 block reads the mar_ap2 and mar_ci2 columns.
                            Try
                                If IsDBNull(rs_fdh.Fields("mar_ap2").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio1 = Format(DateTime.Parse(rs_fdh.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_fdh.Fields("ret_ing_mar").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' RestarHoras receives the window-2 opening time with the
                                    ' Tuesday tolerance, and its result becomes the start.
                                    hora_inicio1 = Format(DateTime.Parse(RestarHoras(rs_fdh.Fields("mar_ap2").Value.ToString, rs_fdh.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                End If

                                If IsDBNull(rs_fdh.Fields("mar_ci2").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin1 = Format(DateTime.Parse(rs_fdh.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                ' Example: a window from 16:00 to 20:00 with ahora at 21:00 gives
                                ' hora_fin1 < ahora, so the event is reported as outside.
                                If IsDBNull(rs_fdh.Fields("mar_ap2").Value) OrElse Format(DateTime.Parse(rs_fdh.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio1 > ahora Or hora_fin1 < ahora Then
                                    rs_fdh.Close()
                                    rs_fdh = Nothing
                                    fuera_apert = True
                                    ' There is no further window after window 2, so this exit is
                                    ' final.
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' A Tuesday window-2 failure is logged, and the result falls back
                                ' to False.
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 2 - dia 2 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                            End Try
                        End If
                        'ACTIVO 2 MIERCOLES
                        If d = 3 Then
                            ' The Wednesday window-2 block reads the mie_ap2 and mie_ci2 columns.
                            Try
                                If IsDBNull(rs_fdh.Fields("mie_ap2").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio1 = Format(DateTime.Parse(rs_fdh.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_fdh.Fields("ret_ing_mie").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' When the Wednesday tolerance is zero or null, this step is
                                    ' skipped and the start stays at the plain mie_ap2 time.
                                    hora_inicio1 = Format(DateTime.Parse(RestarHoras(rs_fdh.Fields("mie_ap2").Value.ToString, rs_fdh.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                End If

                                If IsDBNull(rs_fdh.Fields("mie_ci2").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin1 = Format(DateTime.Parse(rs_fdh.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                ' A mie_ap2 that is null or midnight makes the event count as
                                ' outside, whatever the current time.
                                If IsDBNull(rs_fdh.Fields("mie_ap2").Value) OrElse Format(DateTime.Parse(rs_fdh.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio1 > ahora Or hora_fin1 < ahora Then
                                    rs_fdh.Close()
                                    rs_fdh = Nothing
                                    fuera_apert = True
                                    ' Reaching this line means Wednesday window 2 rejected the
                                    ' event, so the result is True.
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' A Wednesday window-2 failure is logged, and the result falls
                                ' back to False.
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 2 - dia 3 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                            End Try
                        End If
                        'ACTIVO 2 JUEVES
                        If d = 4 Then
                            ' The Thursday window-2 block reads the jue_ap2 and jue_ci2 columns.
                            Try
                                If IsDBNull(rs_fdh.Fields("jue_ap2").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio1 = Format(DateTime.Parse(rs_fdh.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_fdh.Fields("ret_ing_jue").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' RestarHoras takes the window-2 opening time and the Thursday
                                    ' tolerance, and its result is parsed again as a time of day.
                                    hora_inicio1 = Format(DateTime.Parse(RestarHoras(rs_fdh.Fields("jue_ap2").Value.ToString, rs_fdh.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                End If

                                If IsDBNull(rs_fdh.Fields("jue_ci2").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin1 = Format(DateTime.Parse(rs_fdh.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                ' Example: a window from 14:00 to 22:00 with ahora at 13:59 gives
                                ' start > now, so the result is True.
                                If IsDBNull(rs_fdh.Fields("jue_ap2").Value) OrElse Format(DateTime.Parse(rs_fdh.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio1 > ahora Or hora_fin1 < ahora Then
                                    rs_fdh.Close()
                                    rs_fdh = Nothing
                                    fuera_apert = True
                                    ' Reaching this line means Thursday window 2 rejected the
                                    ' event, so the result is True.
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' A Thursday window-2 failure is logged, and the result falls back
                                ' to False.
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 2 - dia 4 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                            End Try
                        End If
                        'ACTIVO 2 VIERNES
                        If d = 5 Then
                            ' The Friday window-2 block reads the vie_ap2 and vie_ci2 columns.
                            Try
                                If IsDBNull(rs_fdh.Fields("vie_ap2").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio1 = Format(DateTime.Parse(rs_fdh.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_fdh.Fields("ret_ing_vie").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' The Friday tolerance is applied to the window-2 opening time
                                    ' in the same way as for window 1.
                                    hora_inicio1 = Format(DateTime.Parse(RestarHoras(rs_fdh.Fields("vie_ap2").Value.ToString, rs_fdh.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                End If

                                If IsDBNull(rs_fdh.Fields("vie_ci2").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin1 = Format(DateTime.Parse(rs_fdh.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                ' The comparisons are strict, so an event at exactly the start or
                                ' exactly the close counts as inside window 2.
                                If IsDBNull(rs_fdh.Fields("vie_ap2").Value) OrElse Format(DateTime.Parse(rs_fdh.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio1 > ahora Or hora_fin1 < ahora Then
                                    rs_fdh.Close()
                                    rs_fdh = Nothing
                                    fuera_apert = True
                                    ' Reaching this line means Friday window 2 rejected the event,
                                    ' so the result is True.
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' A Friday window-2 failure is logged, and the result falls back
                                ' to False.
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 2 - dia 5 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                            End Try
                        End If
                        'ACTIVO 2 SABADO
                        If d = 6 Then
                            ' The Saturday window-2 block reads the sab_ap2 and sab_ci2 columns.
                            Try
                                If IsDBNull(rs_fdh.Fields("sab_ap2").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio1 = Format(DateTime.Parse(rs_fdh.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_fdh.Fields("ret_ing_sab").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' The Saturday tolerance is applied to the window-2 opening
                                    ' time, and its result replaces the plain sab_ap2 start.
                                    hora_inicio1 = Format(DateTime.Parse(RestarHoras(rs_fdh.Fields("sab_ap2").Value.ToString, rs_fdh.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                End If

                                If IsDBNull(rs_fdh.Fields("sab_ci2").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin1 = Format(DateTime.Parse(rs_fdh.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                ' Example: a window from 17:00 to 23:00 with ahora at 23:30 puts
                                ' the event after the close, so the result is True.
                                If IsDBNull(rs_fdh.Fields("sab_ap2").Value) OrElse Format(DateTime.Parse(rs_fdh.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio1 > ahora Or hora_fin1 < ahora Then
                                    rs_fdh.Close()
                                    rs_fdh = Nothing
                                    fuera_apert = True
                                    ' Reaching this line means Saturday window 2 rejected the
                                    ' event, so the result is True.
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' A Saturday window-2 failure is logged, and the result falls back
                                ' to False.
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 2 - dia 6 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                            End Try
                        End If
                        'ACTIVO 2 DOMINGO
                        If d = 7 Then
                            ' The Sunday window-2 block is the last check and reads the dom_ap2
                            ' and dom_ci2 columns.
                            Try
                                If IsDBNull(rs_fdh.Fields("dom_ap2").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio1 = Format(DateTime.Parse(rs_fdh.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_fdh.Fields("ret_ing_dom").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' The Sunday tolerance is applied to the window-2 opening
                                    ' time, and its result replaces the plain dom_ap2 start.
                                    hora_inicio1 = Format(DateTime.Parse(RestarHoras(rs_fdh.Fields("dom_ap2").Value.ToString, rs_fdh.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                End If

                                If IsDBNull(rs_fdh.Fields("dom_ci2").Value) = False AndAlso Format(DateTime.Parse(rs_fdh.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin1 = Format(DateTime.Parse(rs_fdh.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                ' Example: a window from 18:00 to 21:00 with ahora at 19:00 is
                                ' inside, so execution reaches the cleanup and returns False.
                                If IsDBNull(rs_fdh.Fields("dom_ap2").Value) OrElse Format(DateTime.Parse(rs_fdh.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio1 > ahora Or hora_fin1 < ahora Then
                                    rs_fdh.Close()
                                    rs_fdh = Nothing
                                    fuera_apert = True
                                    ' Reaching this line means Sunday window 2 rejected the event,
                                    ' so the result is True.
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' A Sunday window-2 failure is logged, and the result falls back
                                ' to False.
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 2 - dia 7 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                            End Try
                        End If
                    End If 'ACTIVO 2
                Catch ex As Exception
                    ' An error outside the per-day Try blocks, such as a missing activo1 or
                    ' activo2 column, goes to the service event log rather than errors_log, and
                    ' the function still returns False.
                    Err.Clear()
                    eventlog_control.WriteEntry("Fuera de Apertura Total - " & ex.Message)
                End Try
            End If
            If rs_fdh IsNot Nothing Then
                ' A State greater than zero means the recordset is still open, so it is closed
                ' only when it needs to be.
                If rs_fdh.State > 0 Then
                    rs_fdh.Close()
                End If
                rs_fdh = Nothing
            End If
            ' Every path that reaches here has found the event inside a window, found no schedule
            ' row, or logged an error, and all of them report False.
            fuera_apert = False
        Catch ex As Exception
            ' A failure while building the command or opening the recordset lands here; any open
            ' recordset is closed before the error is logged.
            If rs_fdh IsNot Nothing Then
                If rs_fdh.State > 0 Then
                    rs_fdh.Close()
                End If
                rs_fdh = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - fuera_apert")
            Err.Clear()
            ' An error is reported as not outside the schedule, so a database failure never makes
            ' the event count as outside.
            fuera_apert = False
        End Try
    End Function

End Module
