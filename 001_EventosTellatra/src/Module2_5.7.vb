Imports ADODB

Partial Module Module2_5

    ''' <summary>
    ''' Returns True when the current local time falls outside the partition's allowed hours for
    ''' today, and False otherwise. It reads one row of horario for the account and partition. For
    ''' today's weekday it checks the first window (ap1 minus tolerance up to ci1) when activo1 is
    ''' "True". Then it checks the second window (ap2 up to ci2) when activo2 is "True". A failure
    ''' inside a day check is logged and evaluation goes on. Any other failure makes the function
    ''' return False, so an error never reports a disarm as out of hours.
    ''' </summary>
    Private Function fuera_apert(cuenta_m5 As String, num_part_m5 As String) As Boolean
        ' Holds the single schedule row. It is closed and set to Nothing before every return, both
        ' on the early True exits and in the cleanup paths, so no recordset stays open after the
        ' call.
        Dim rs3 As Recordset
        Try


            ' The default result stands for "inside schedule". Only the explicit True exits inside
            ' the day checks change it before the function returns.
            fuera_apert = False

            'AQUI DEBEMOS COMPARAR FECHAS Y HORAS
            Dim dia_semana = Weekday(Now(), FirstDayOfWeek.Monday)
            Dim hora_actual As DateTime
            ' The time is taken as UTC and converted back to local, so the value compared is the
            ' machine's local wall-clock time.
            Dim fecha_hora_actual_ut As DateTime = Now.ToUniversalTime()
            ' Format yields only "HH:mm:ss" text. Assigning that text to a DateTime keeps only the
            ' time of day on the default date. That is the same date part that inicio, fin and
            ' Nothing carry, so the later comparisons work on time of day alone, e.g. 14:05:30
            ' against 13:00:00.
            hora_actual = Format(fecha_hora_actual_ut.ToLocalTime(), "HH:mm:ss")

            ' The recordset is created before the command so that both catch blocks and the
            ' cleanup can test it against Nothing and close it.
            rs3 = New Recordset
            Dim cmd3 As New Command
            cmd3.ActiveConnection = dbs
            ' Both placeholders are positional, so the parameters must be appended in the same
            ' order as the ? marks: account first, then partition.
            cmd3.CommandText = "select * from horario where cuenta_mst = ? and num_part = ?"
            ' A Nothing account is sent as an empty string rather than a null, so the query runs
            ' and simply finds no row instead of failing on a null parameter.
            cmd3.Parameters.Append(cmd3.CreateParameter("cuenta_mst", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, If(cuenta_m5, "")))
            cmd3.Parameters.Append(cmd3.CreateParameter("num_part", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, If(num_part_m5, "")))
            ' A read-only cursor is enough because the row is only read. Only the first matching
            ' row is ever used, since the code never moves the cursor forward.
            rs3.Open(cmd3, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            ' With no schedule row the whole check is skipped and the function returns False, so
            ' an account without a horario entry is never flagged.
            If rs3.EOF <> True Then
                Try
                    ' Nothing for a DateTime is midnight on the default date. If a day's opening
                    ' or closing is unset or 00:00:00, inicio or fin stays at 00:00:00. Then any
                    ' time after midnight satisfies fin < hora_actual.
                    Dim inicio As DateTime = Nothing
                    Dim fin As DateTime = Nothing
                    Dim dentro1 As Boolean = False
                    ' The first window is evaluated only when activo1 is present and its text is
                    ' exactly "True". A null, "False" or any other text skips straight to the
                    ' second-window section at the label.
                    If IsDBNull(rs3.Fields("activo1").Value) <> True Then
                        If rs3.Fields("activo1").Value.ToString() = "True" Then
                            ' Monday, first window. Each weekday block below repeats the same four
                            ' steps with that day's columns: opening, tolerance-adjusted start,
                            ' closing, then the outside test.
                            If dia_semana = 1 Then
                                Try
                                    ' A null opening leaves inicio at 00:00:00. The outside test
                                    ' below then treats the day as having no opening at all.
                                    If IsDBNull(rs3.Fields("lun_ap1").Value) <> True Then
                                        ' A midnight opening is the marker for "no opening this
                                        ' day", so it is not copied into inicio.
                                        If Format(DateTime.Parse(rs3.Fields("lun_ap1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            inicio = Format(DateTime.Parse(rs3.Fields("lun_ap1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    ' A non-zero ret_ing_lun replaces the plain opening with
                                    ' RestarHoras of the opening and the tolerance. For example,
                                    ' if RestarHoras returns 08:45:00 for 09:00:00 and 00:15:00, a
                                    ' disarm at 08:50 is no longer before inicio.
                                    If IsDBNull(rs3.Fields("ret_ing_lun").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("ret_ing_lun").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            ' The same ret_ing_lun tolerance is used for both
                                            ' windows of the day. It is read again in the
                                            ' second-window Monday block.
                                            inicio = Format(DateTime.Parse(RestarHoras(rs3.Fields("lun_ap1").Value.ToString(), rs3.Fields("ret_ing_lun").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                    ' The closing time becomes fin. If it is null or midnight, fin
                                    ' keeps its previous value, which is 00:00:00 at this point.
                                    If IsDBNull(rs3.Fields("lun_ci1").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("lun_ci1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            fin = Format(DateTime.Parse(rs3.Fields("lun_ci1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    'DEBEMOS COMPARAR LA HORA ACTUAL
                                    If IsDBNull(rs3.Fields("lun_ap1").Value) = True OrElse Format(DateTime.Parse(rs3.Fields("lun_ap1").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or inicio > hora_actual Or fin < hora_actual Then 'sin aperturas
                                        ' Before reporting True, a second window is given a
                                        ' chance, but only when activo2 is exactly "True".
                                        If IsDBNull(rs3.Fields("activo2").Value) <> True Then
                                            If rs3.Fields("activo2").Value.ToString() = "True" Then
                                                ' Only a time after the first closing is handed on
                                                ' to the second window. A time before inicio, or a
                                                ' day with no opening, returns True at once even
                                                ' when activo2 is enabled.
                                                If fin < hora_actual Then
                                                    GoTo evalua_seg_activo
                                                End If

                                            End If
                                        End If
                                        ' The recordset is closed here because Exit Function skips
                                        ' the cleanup at the end of the outer Try.
                                        rs3.Close()
                                        rs3 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True


                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - Fuerta Apert - activo 1 - dia 1 - " & cuenta_m5 & " -  num_part: " & num_part_m5)
                                End Try
                            End If
                            ' Tuesday, first window. It follows the same steps as Monday, using
                            ' the mar_ columns and ret_ing_mar.
                            If dia_semana = 2 Then
                                Try
                                    If IsDBNull(rs3.Fields("mar_ap1").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("mar_ap1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            inicio = Format(DateTime.Parse(rs3.Fields("mar_ap1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs3.Fields("ret_ing_mar").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("ret_ing_mar").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            inicio = Format(DateTime.Parse(RestarHoras(rs3.Fields("mar_ap1").Value.ToString(), rs3.Fields("ret_ing_mar").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs3.Fields("mar_ci1").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("mar_ci1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            fin = Format(DateTime.Parse(rs3.Fields("mar_ci1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If


                                    ' Same outside test as Monday. With mar_ap1 08:00, mar_ci1
                                    ' 12:00 and now 07:30, inicio > hora_actual holds and the
                                    ' result is True without checking the second window.
                                    If IsDBNull(rs3.Fields("mar_ap1").Value) = True OrElse Format(DateTime.Parse(rs3.Fields("mar_ap1").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or inicio > hora_actual Or fin < hora_actual Then 'sin aperturas
                                        If IsDBNull(rs3.Fields("activo2").Value) <> True Then
                                            If rs3.Fields("activo2").Value.ToString() = "True" Then
                                                ' After the first closing, with activo2 "True",
                                                ' control moves to the second window instead of
                                                ' returning.
                                                If fin < hora_actual Then
                                                    GoTo evalua_seg_activo
                                                End If
                                            End If
                                        End If
                                        ' Closed before the early return for the same reason as in
                                        ' the Monday block.
                                        rs3.Close()
                                        rs3 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True


                                Catch ex As Exception
                                    ' The log context carries "dia 2" so the failing weekday can
                                    ' be told apart in the error log.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - Fuerta Apert - activo 1 - dia 2 - " & cuenta_m5 & " -  num_part: " & num_part_m5)
                                End Try
                            End If
                            ' Wednesday, first window, using the mie_ columns and ret_ing_mie.
                            If dia_semana = 3 Then
                                Try
                                    If IsDBNull(rs3.Fields("mie_ap1").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("mie_ap1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            inicio = Format(DateTime.Parse(rs3.Fields("mie_ap1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs3.Fields("ret_ing_mie").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("ret_ing_mie").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            inicio = Format(DateTime.Parse(RestarHoras(rs3.Fields("mie_ap1").Value.ToString(), rs3.Fields("ret_ing_mie").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs3.Fields("mie_ci1").Value) <> True Then
                                        If rs3.Fields("mie_ci1").Value.ToString() <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            fin = Format(DateTime.Parse(rs3.Fields("mie_ci1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If


                                    ' Outside test for Wednesday's first window. A midnight or
                                    ' null mie_ap1 counts as no opening and yields True unless the
                                    ' time is after fin and activo2 is "True".
                                    If IsDBNull(rs3.Fields("mie_ap1").Value) = True OrElse Format(DateTime.Parse(rs3.Fields("mie_ap1").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or inicio > hora_actual Or fin < hora_actual Then 'sin aperturas
                                        If IsDBNull(rs3.Fields("activo2").Value) <> True Then
                                            If rs3.Fields("activo2").Value.ToString() = "True" Then
                                                If fin < hora_actual Then
                                                    GoTo evalua_seg_activo
                                                End If
                                            End If
                                        End If
                                        ' The early True exit releases the recordset first,
                                        ' because the final cleanup block is not reached after
                                        ' Exit Function.
                                        rs3.Close()
                                        rs3 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    ' The error is logged and the Wednesday check is abandoned. If
                                    ' inicio or fin were already set, they keep their values for
                                    ' the second-window section.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - Fuerta Apert - activo 1 - dia 3 - " & cuenta_m5 & " -  num_part: " & num_part_m5)
                                End Try
                            End If
                            ' Thursday, first window, using the jue_ columns and ret_ing_jue.
                            If dia_semana = 4 Then
                                Try
                                    If IsDBNull(rs3.Fields("jue_ap1").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("jue_ap1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            inicio = Format(DateTime.Parse(rs3.Fields("jue_ap1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs3.Fields("ret_ing_jue").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("ret_ing_jue").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            ' The tolerance-adjusted start overrides the plain
                                            ' jue_ap1 value set just above, so the order of these
                                            ' two steps matters.
                                            inicio = Format(DateTime.Parse(RestarHoras(rs3.Fields("jue_ap1").Value.ToString(), rs3.Fields("ret_ing_jue").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs3.Fields("jue_ci1").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("jue_ci1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            fin = Format(DateTime.Parse(rs3.Fields("jue_ci1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If


                                    ' Thursday outside test, identical in form to the other days.
                                    If IsDBNull(rs3.Fields("jue_ap1").Value) = True OrElse Format(DateTime.Parse(rs3.Fields("jue_ap1").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or inicio > hora_actual Or fin < hora_actual Then 'sin aperturas
                                        If IsDBNull(rs3.Fields("activo2").Value) <> True Then
                                            If rs3.Fields("activo2").Value.ToString() = "True" Then
                                                ' A time after the closing is handed to the second
                                                ' window when it is enabled.
                                                If fin < hora_actual Then
                                                    GoTo evalua_seg_activo
                                                End If
                                            End If
                                        End If
                                        ' The recordset is closed and the result set to True
                                        ' before leaving the function.
                                        rs3.Close()
                                        rs3 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    ' The failure is logged with "dia 4" and evaluation continues
                                    ' at the second-window label.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - Fuerta Apert - activo 1 - dia 4 - " & cuenta_m5 & " -  num_part: " & num_part_m5)
                                End Try
                            End If
                            ' Friday, first window, using the vie_ columns and ret_ing_vie.
                            If dia_semana = 5 Then
                                Try
                                    If IsDBNull(rs3.Fields("vie_ap1").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("vie_ap1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            inicio = Format(DateTime.Parse(rs3.Fields("vie_ap1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs3.Fields("ret_ing_vie").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("ret_ing_vie").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            inicio = Format(DateTime.Parse(RestarHoras(rs3.Fields("vie_ap1").Value.ToString(), rs3.Fields("ret_ing_vie").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs3.Fields("vie_ci1").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("vie_ci1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            fin = Format(DateTime.Parse(rs3.Fields("vie_ci1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Friday outside test. For example, with vie_ap1 09:00, no
                                    ' tolerance, vie_ci1 18:00 and now 18:30, fin < hora_actual
                                    ' makes the time outside.
                                    If IsDBNull(rs3.Fields("vie_ap1").Value) = True OrElse Format(DateTime.Parse(rs3.Fields("vie_ap1").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or inicio > hora_actual Or fin < hora_actual Then 'sin aperturas
                                        If IsDBNull(rs3.Fields("activo2").Value) <> True Then
                                            If rs3.Fields("activo2").Value.ToString() = "True" Then
                                                ' With activo2 "True" and the time past vie_ci1, the
                                                ' second window decides the result.
                                                If fin < hora_actual Then
                                                    GoTo evalua_seg_activo
                                                End If
                                            End If
                                        End If
                                        ' The recordset is released before the early True return.
                                        rs3.Close()
                                        rs3 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True

                                Catch ex As Exception
                                    ' Friday errors are logged and do not stop the function.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - Fuerta Apert - activo 1 - dia 5 - " & cuenta_m5 & " -  num_part: " & num_part_m5)
                                End Try


                            End If
                            ' Saturday, first window, using the sab_ columns and ret_ing_sab.
                            If dia_semana = 6 Then
                                Try
                                    If IsDBNull(rs3.Fields("sab_ap1").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("sab_ap1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            inicio = Format(DateTime.Parse(rs3.Fields("sab_ap1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs3.Fields("ret_ing_sab").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("ret_ing_sab").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            inicio = Format(DateTime.Parse(RestarHoras(rs3.Fields("sab_ap1").Value.ToString(), rs3.Fields("ret_ing_sab").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs3.Fields("sab_ci1").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("sab_ci1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            fin = Format(DateTime.Parse(rs3.Fields("sab_ci1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If


                                    ' Saturday outside test. A null or midnight sab_ap1 means no
                                    ' Saturday opening, so any disarm is reported as outside
                                    ' unless the second window applies.
                                    If IsDBNull(rs3.Fields("sab_ap1").Value) = True OrElse Format(DateTime.Parse(rs3.Fields("sab_ap1").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or inicio > hora_actual Or fin < hora_actual Then 'sin aperturas
                                        If IsDBNull(rs3.Fields("activo2").Value) <> True Then
                                            If rs3.Fields("activo2").Value.ToString() = "True" Then
                                                ' Only a time after the Saturday closing goes on to
                                                ' the second window.
                                                If fin < hora_actual Then
                                                    GoTo evalua_seg_activo
                                                End If
                                            End If
                                        End If
                                        ' The recordset is closed before returning True.
                                        rs3.Close()
                                        rs3 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True

                                Catch ex As Exception
                                    ' Saturday failures are logged with "dia 6".
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - Fuerta Apert - activo 1 - dia 6 - " & cuenta_m5 & " -  num_part: " & num_part_m5)
                                End Try
                            End If
                            ' Sunday, first window, using the dom_ columns and ret_ing_dom.
                            ' Weekday returns 7 for Sunday when Monday is the first day.
                            If dia_semana = 7 Then
                                Try
                                    If IsDBNull(rs3.Fields("dom_ap1").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("dom_ap1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            inicio = Format(DateTime.Parse(rs3.Fields("dom_ap1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs3.Fields("ret_ing_dom").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("ret_ing_dom").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            inicio = Format(DateTime.Parse(RestarHoras(rs3.Fields("dom_ap1").Value.ToString(), rs3.Fields("ret_ing_dom").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs3.Fields("dom_ci1").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("dom_ci1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            fin = Format(DateTime.Parse(rs3.Fields("dom_ci1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If


                                    ' Sunday outside test, the same rule as the other days.
                                    If IsDBNull(rs3.Fields("dom_ap1").Value) = True OrElse Format(DateTime.Parse(rs3.Fields("dom_ap1").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or inicio > hora_actual Or fin < hora_actual Then 'sin aperturas
                                        If IsDBNull(rs3.Fields("activo2").Value) <> True Then
                                            If rs3.Fields("activo2").Value.ToString() = "True" Then
                                                If fin < hora_actual Then
                                                    ' A time after the Sunday closing goes to the second
                                                    ' window when it is enabled.
                                                    GoTo evalua_seg_activo
                                                End If
                                            End If
                                        End If
                                        ' The recordset is released before the early True return.
                                        rs3.Close()
                                        rs3 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True

                                Catch ex As Exception
                                    ' Sunday failures are logged and execution continues to the
                                    ' label.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - Fuerta Apert - activo 1- dia 7 - " & cuenta_m5 & " -  num_part: " & num_part_m5)
                                End Try
                            End If
                        End If
                    End If
                    ' A time inside today's first window is inside schedule; the second window is
                    ' not consulted.
                    If dentro1 Then
                        rs3.Close()
                        rs3 = Nothing
                        Exit Function
                    End If
' Reached by the GoTo from a first-window test, or by falling through once the first-window
' section ends with the first window off or its check failed. inicio and fin still hold whatever the first window assigned, and a second-window
' column that is null or midnight leaves them unchanged.
evalua_seg_activo:
                    ' The second window is evaluated only when activo2 is present and its text is
                    ' exactly "True". Otherwise control leaves the row check and the function
                    ' returns False.
                    If IsDBNull(rs3.Fields("activo2").Value) <> True Then
                        If rs3.Fields("activo2").Value.ToString() = "True" Then

                            ' Monday, second window. Unlike the first window, a hit here returns
                            ' True directly, because there is no further window to fall back on.
                            If dia_semana = 1 Then
                                Try
                                    ' A null or midnight lun_ap2 leaves inicio unchanged, but the
                                    ' outside test below then returns True because that opening is
                                    ' missing.
                                    If IsDBNull(rs3.Fields("lun_ap2").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("lun_ap2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            inicio = Format(DateTime.Parse(rs3.Fields("lun_ap2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs3.Fields("ret_ing_lun").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("ret_ing_lun").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            ' The day's single tolerance, ret_ing_lun, is applied
                                            ' to the second opening as well. If RestarHoras gives
                                            ' 15:45 for 16:00, a disarm at 15:50 counts as inside.
                                            inicio = Format(DateTime.Parse(RestarHoras(rs3.Fields("lun_ap2").Value.ToString(), rs3.Fields("ret_ing_lun").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                    ' The second closing replaces fin. Example: with lun_ap2
                                    ' 16:00, lun_ci2 20:00 and now 14:00, inicio > hora_actual
                                    ' holds and the result is True.
                                    If IsDBNull(rs3.Fields("lun_ci2").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("lun_ci2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            fin = Format(DateTime.Parse(rs3.Fields("lun_ci2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Outside the second window if the opening is missing or
                                    ' midnight, before inicio, or after fin. Example: now 17:00
                                    ' inside 16:00–20:00 fails every operand, so the block falls
                                    ' through and the function later returns False.
                                    If IsDBNull(rs3.Fields("lun_ap2").Value) = True OrElse Format(DateTime.Parse(rs3.Fields("lun_ap2").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or inicio > hora_actual Or fin < hora_actual Then 'sin aperturas
                                        ' The recordset is closed here because Exit Function
                                        ' bypasses the cleanup below.
                                        rs3.Close()
                                        rs3 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch ex As Exception
                                    ' The error is logged with "activo 2 - dia 1". The function
                                    ' then continues to cleanup and returns False.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - Fuerta Apert - activo 2 - dia 1 - " & cuenta_m5 & " -  num_part: " & num_part_m5)
                                End Try
                            End If
                            ' Tuesday, second window, using mar_ap2, mar_ci2 and the shared
                            ' ret_ing_mar tolerance.
                            If dia_semana = 2 Then
                                Try
                                    If IsDBNull(rs3.Fields("mar_ap2").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("mar_ap2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            inicio = Format(DateTime.Parse(rs3.Fields("mar_ap2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs3.Fields("ret_ing_mar").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("ret_ing_mar").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            inicio = Format(DateTime.Parse(RestarHoras(rs3.Fields("mar_ap2").Value.ToString(), rs3.Fields("ret_ing_mar").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs3.Fields("mar_ci2").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("mar_ci2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            fin = Format(DateTime.Parse(rs3.Fields("mar_ci2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Tuesday second-window outside test. A time between the
                                    ' tolerance-adjusted mar_ap2 and mar_ci2 passes through,
                                    ' leaving the result False.
                                    If IsDBNull(rs3.Fields("mar_ap2").Value) = True OrElse Format(DateTime.Parse(rs3.Fields("mar_ap2").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or inicio > hora_actual Or fin < hora_actual Then 'sin aperturas
                                        ' The recordset is released before the True return.
                                        rs3.Close()
                                        rs3 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If

                                Catch ex As Exception
                                    ' A failure here is logged and the result stays False.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - Fuerta Apert - activo 2 - dia 2 - " & cuenta_m5 & " -  num_part: " & num_part_m5)
                                End Try
                            End If
                            ' Wednesday, second window, using mie_ap2, mie_ci2 and ret_ing_mie.
                            If dia_semana = 3 Then
                                Try
                                    If IsDBNull(rs3.Fields("mie_ap2").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("mie_ap2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            inicio = Format(DateTime.Parse(rs3.Fields("mie_ap2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs3.Fields("ret_ing_mie").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("ret_ing_mie").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            inicio = Format(DateTime.Parse(RestarHoras(rs3.Fields("mie_ap2").Value.ToString(), rs3.Fields("ret_ing_mie").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs3.Fields("mie_ci2").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("mie_ci2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            fin = Format(DateTime.Parse(rs3.Fields("mie_ci2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Wednesday second-window outside test. A missing opening, an
                                    ' early time or a late time each return True.
                                    If IsDBNull(rs3.Fields("mie_ap2").Value) = True OrElse Format(DateTime.Parse(rs3.Fields("mie_ap2").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or inicio > hora_actual Or fin < hora_actual Then 'sin aperturas
                                        ' The recordset is closed before returning True.
                                        rs3.Close()
                                        rs3 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch ex As Exception
                                    ' Wednesday second-window errors are logged with "activo 2 -
                                    ' dia 3".
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - Fuerta Apert - activo 2 - dia 3 - " & cuenta_m5 & " -  num_part: " & num_part_m5)
                                End Try
                            End If
                            ' Thursday, second window, using jue_ap2, jue_ci2 and ret_ing_jue.
                            If dia_semana = 4 Then
                                Try
                                    If IsDBNull(rs3.Fields("jue_ap2").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("jue_ap2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            inicio = Format(DateTime.Parse(rs3.Fields("jue_ap2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs3.Fields("ret_ing_jue").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("ret_ing_jue").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            ' The tolerance-adjusted start overrides the plain
                                            ' jue_ap2 value, the same as in the first window.
                                            inicio = Format(DateTime.Parse(RestarHoras(rs3.Fields("jue_ap2").Value.ToString(), rs3.Fields("ret_ing_jue").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs3.Fields("jue_ci2").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("jue_ci2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            fin = Format(DateTime.Parse(rs3.Fields("jue_ci2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Thursday second-window outside test. True here ends the
                                    ' function.
                                    If IsDBNull(rs3.Fields("jue_ap2").Value) = True OrElse Format(DateTime.Parse(rs3.Fields("jue_ap2").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or inicio > hora_actual Or fin < hora_actual Then 'sin aperturas
                                        ' The recordset is closed before the early exit.
                                        rs3.Close()
                                        rs3 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch ex As Exception
                                    ' Thursday second-window errors are logged and the function
                                    ' goes on to return False.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - Fuerta Apert - activo 2 - dia 4 - " & cuenta_m5 & " -  num_part: " & num_part_m5)
                                End Try
                            End If
                            ' Friday, second window, using vie_ap2, vie_ci2 and ret_ing_vie.
                            If dia_semana = 5 Then
                                Try
                                    If IsDBNull(rs3.Fields("vie_ap2").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("vie_ap2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            inicio = Format(DateTime.Parse(rs3.Fields("vie_ap2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs3.Fields("ret_ing_vie").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("ret_ing_vie").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            inicio = Format(DateTime.Parse(RestarHoras(rs3.Fields("vie_ap2").Value.ToString(), rs3.Fields("ret_ing_vie").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs3.Fields("vie_ci2").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("vie_ci2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            fin = Format(DateTime.Parse(rs3.Fields("vie_ci2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Friday second-window outside test. For example, with vie_ap2
                                    ' 19:00, vie_ci2 23:00 and now 23:30, fin < hora_actual gives
                                    ' True.
                                    If IsDBNull(rs3.Fields("vie_ap2").Value) = True OrElse Format(DateTime.Parse(rs3.Fields("vie_ap2").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or inicio > hora_actual Or fin < hora_actual Then 'sin aperturas
                                        ' The recordset is released before returning True.
                                        rs3.Close()
                                        rs3 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If

                                Catch ex As Exception
                                    ' Friday second-window errors are logged with "activo 2 - dia
                                    ' 5".
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - Fuerta Apert - activo 2 - dia 5 - " & cuenta_m5 & " -  num_part: " & num_part_m5)
                                End Try


                            End If
                            ' Saturday, second window, using sab_ap2, sab_ci2 and ret_ing_sab.
                            If dia_semana = 6 Then
                                Try
                                    If IsDBNull(rs3.Fields("sab_ap2").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("sab_ap2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            inicio = Format(DateTime.Parse(rs3.Fields("sab_ap2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs3.Fields("ret_ing_sab").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("ret_ing_sab").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            inicio = Format(DateTime.Parse(RestarHoras(rs3.Fields("sab_ap2").Value.ToString(), rs3.Fields("ret_ing_sab").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs3.Fields("sab_ci2").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("sab_ci2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            fin = Format(DateTime.Parse(rs3.Fields("sab_ci2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Saturday second-window outside test. A null or midnight
                                    ' sab_ap2 yields True.
                                    If IsDBNull(rs3.Fields("sab_ap2").Value) = True OrElse Format(DateTime.Parse(rs3.Fields("sab_ap2").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or inicio > hora_actual Or fin < hora_actual Then 'sin aperturas
                                        ' The recordset is closed before the True return.
                                        rs3.Close()
                                        rs3 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If

                                Catch ex As Exception
                                    ' Saturday second-window errors are logged and do not stop the
                                    ' function.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - Fuerta Apert - activo 2 - dia 6 - " & cuenta_m5 & " -  num_part: " & num_part_m5)
                                End Try
                            End If
                            ' Sunday, second window, using dom_ap2, dom_ci2 and ret_ing_dom.
                            If dia_semana = 7 Then
                                Try
                                    If IsDBNull(rs3.Fields("dom_ap2").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("dom_ap2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            inicio = Format(DateTime.Parse(rs3.Fields("dom_ap2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs3.Fields("ret_ing_dom").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("ret_ing_dom").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            inicio = Format(DateTime.Parse(RestarHoras(rs3.Fields("dom_ap2").Value.ToString(), rs3.Fields("ret_ing_dom").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs3.Fields("dom_ci2").Value) <> True Then
                                        If Format(DateTime.Parse(rs3.Fields("dom_ci2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then 'sin aperturas
                                            fin = Format(DateTime.Parse(rs3.Fields("dom_ci2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Sunday second-window outside test, the last chance for a
                                    ' True result.
                                    If IsDBNull(rs3.Fields("dom_ap2").Value) = True OrElse Format(DateTime.Parse(rs3.Fields("dom_ap2").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or inicio > hora_actual Or fin < hora_actual Then 'sin aperturas
                                        ' The recordset is closed before the early exit.
                                        rs3.Close()
                                        rs3 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If

                                Catch ex As Exception
                                    ' Sunday second-window errors are logged with "activo 2 - dia
                                    ' 7".
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - Fuerta Apert - activo 2 - dia 7 - " & cuenta_m5 & " -  num_part: " & num_part_m5)
                                End Try
                            End If
                        End If
                    End If

                Catch ex As Exception
                    ' A failure outside any day block, such as a missing activo1 or activo2
                    ' column, goes to the system event log rather than the error log. The function
                    ' then returns False.
                    Err.Clear()
                    eventlog_control.WriteEntry("Fuera de Apertura Total - " & ex.Message)
                End Try

            End If
            ' Common cleanup for every path that did not return True: no row, an inside-schedule
            ' result, or a caught error. State above zero means the recordset is still open.
            If Not rs3 Is Nothing Then
                If rs3.State > 0 Then
                    rs3.Close()

                End If
                rs3 = Nothing
            End If

            ' Every path that reaches here is reported as inside the schedule.
            fuera_apert = False
        Catch ex As Exception
            ' The outer handler catches failures in opening the query or building the command. It
            ' closes the recordset only if Open had succeeded.
            If Not rs3 Is Nothing Then
                If rs3.State > 0 Then
                    rs3.Close()
                End If
                rs3 = Nothing
            End If
            ' The error is logged with only the function context, not the account or partition.
            errors_log(ex.Message(), "Servicio Eventos - Module2.5 - fuera_apert")
            Err.Clear()
            ' An unexpected failure is reported as "not outside schedule", so a lookup error never
            ' produces a True result.
            fuera_apert = False
        End Try
    End Function
End Module
