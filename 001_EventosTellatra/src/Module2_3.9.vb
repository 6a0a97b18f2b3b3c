Imports ADODB

Partial Module Module2_3


#Region "Pasada Cierre"
    ''' <summary>
    ''' Returns True when the current local time of day has reached today's closing time for the
    ''' account and partition. It returns False otherwise, including when there is no schedule row,
    ''' neither shift is active, or an error is caught. Shift 1 is checked first and can return True
    ''' at once unless shift 2 is active. A False from shift 1 only leaves its day block, so
    ''' shift 2 is still evaluated and
    ''' has the final say. Only times of day are compared: every Date here is built from an
    ''' "HH:mm:ss" string, so all of them share the same fixed date part.
    ''' </summary>
    Private Function pasada_cierre(ByVal cuenta_m3 As String, ByVal num_part_m3 As String) As Boolean

        ' Declared before the Try so the outer Catch can still reach it and close the recordset.
        Dim rs_3 = New ADODB.Recordset
        ' Opening time of today's shift. Like salida, it starts at the Date default of 00:00:00
        ' and keeps its value when the shift's field is zero. Both variables are shared by the
        ' shift-1 and shift-2 blocks, so shift 2 sees shift 1's values for any field it does not
        ' overwrite.
        Dim entrada As Date
        ' Closing time, possibly moved later by the day's exit delay. The result comes from
        ' comparing it with hoy.
        Dim salida As Date
        ' Current local time of day, taken once so every comparison in the method uses the same
        ' instant.
        Dim hoy As Date
        ' Holds 1 for Monday through 7 for Sunday and selects which of the seven day blocks runs
        ' in each shift.
        Dim dia_semana As Integer
        ' Default result, kept whenever no block returns early.
        pasada_cierre = False

        Try

            ' With Monday as the first day, Weekday returns 1 on Monday and 7 on Sunday, matching
            ' the numbering of the day blocks below. With the default Sunday start, every block
            ' would be matched to the wrong day.
            dia_semana = Weekday(Now, FirstDayOfWeek.Monday) ' indica que inior la semana en lunes 

            ' Current local date and time, converted next to UTC and back to local.
            Dim Ahorau As DateTime = DateTime.Now
            Ahorau = Ahorau.ToUniversalTime()
            ' The round trip through UTC ends back in local time. Formatting to "HH:mm:ss" and
            ' assigning the string to a Date drops the calendar date, so 14:05:30 on any day
            ' becomes 14:05:30 on the same fixed date as the schedule times. That is what makes
            ' the plain < and > comparisons below meaningful.
            hoy = Format(Ahorau.ToLocalTime, "HH:mm:ss") 'hora actual
            ' A parameterized command keeps the account and partition values out of the SQL text.
            Dim cmd_3 As New ADODB.Command
            ' The command runs on whatever dbs holds, so that connection has to be usable when
            ' this method is called.
            cmd_3.ActiveConnection = dbs
            ' The two ? markers are positional: ADO binds them in the order the parameters are
            ' appended, so the two Append calls must stay in this order.
            cmd_3.CommandText = "select * from horario where cuenta_mst = ? and num_part = ?"
            ' Math.Max keeps the declared size at least 1, because Len returns 0 for an empty or
            ' Nothing string. Appending "" turns Nothing into an empty string, so the parameter
            ' always receives a String.
            cmd_3.Parameters.Append(cmd_3.CreateParameter("cuenta_mst", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(cuenta_m3)), cuenta_m3 & ""))
            ' Same sizing rule for the partition number, which binds to the second ? in the query.
            cmd_3.Parameters.Append(cmd_3.CreateParameter("num_part", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(num_part_m3)), num_part_m3 & ""))
            ' Read-only lock: the schedule row is only read here, never updated.
            rs_3.Open(cmd_3, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            ' Only the first matching row is used. With no row, the method falls through to the
            ' close below and returns False.
            If Not rs_3.EOF Then
                ' The activo1 flag enables shift 1. A null flag skips all seven shift-1 day blocks
                ' and goes straight to the shift-2 check.
                If Not IsDBNull(rs_3.Fields("activo1").Value) Then
                    ' The flag is compared through its text, so only a value whose ToString is
                    ' exactly "True", such as a Boolean True, enables the shift.
                    If rs_3.Fields("activo1").Value.ToString = "True" Then

                        ' Each day has its own Try, so an error while reading one day's fields is
                        ' logged and the following day blocks and shift 2 still run.
                        Try
                            ' Monday, shift 1. Only the block whose number equals dia_semana does
                            ' any work; the other six are skipped by this test.
                            If dia_semana = 1 Then 'corresponde al lunes
                                ' A closing time of 00:00:00 means no closing time is set for the
                                ' day, and salida is left unchanged.
                                If Not IsDBNull(rs_3.Fields("lun_ci1").Value) AndAlso Format(DateTime.Parse(rs_3.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Parsed and cut back to its time of day, so a stored closing
                                    ' time of 18:00 becomes 18:00:00 on the same fixed date as
                                    ' hoy.
                                    salida = Format(DateTime.Parse(rs_3.Fields("lun_ci1").Value.ToString), "HH:mm:ss") 'tomamos la salida del dia lunes

                                    ' ret_sal_lun is the Monday exit delay. A null or empty value
                                    ' leaves the plain closing time in force.
                                    If Not IsDBNull(rs_3.Fields("ret_sal_lun").Value) And rs_3.Fields("ret_sal_lun").Value.ToString <> "" Then
                                        ' A delay of 00:00:00 is treated as no delay.
                                        If Format(DateTime.Parse(rs_3.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' SumarHoras receives the raw closing-time and delay
                                            ' strings. The string it returns is parsed, cut to its
                                            ' time of day and replaces the value set above.
                                            salida = Format(DateTime.Parse(SumarHoras(rs_3.Fields("lun_ci1").Value.ToString, rs_3.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss") 'tomamos la salida del dia lunes por retardo
                                        End If
                                    End If
                                End If

                                ' The opening time is read after the closing time. A zero opening
                                ' time leaves entrada at its previous value.
                                If Not IsDBNull(rs_3.Fields("lun_ap1").Value) AndAlso Format(DateTime.Parse(rs_3.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    ' Only used to detect schedules that cross midnight.
                                    entrada = Format(DateTime.Parse(rs_3.Fields("lun_ap1").Value.ToString), "HH:mm:ss") 'tomamos la entrada del dia lunes

                                End If

                                ' An opening time later than the closing time means the shift runs
                                ' overnight, for example open at 22:00:00 and close at 06:00:00.
                                If entrada > salida Then

                                    Dim horafin As Date
                                    ' The last second of the day, used as the upper limit for the
                                    ' evening part of an overnight shift.
                                    horafin = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")

                                    ' Evening part of an overnight shift: with entrada 22:00:00
                                    ' and hoy 23:10:00, the shift is open, so closing has not been
                                    ' passed.
                                    If hoy <= horafin And entrada < hoy Then ' hoy surpasa a entrada y se cambio de dia
                                        pasada_cierre = False
                                        ' Exit Try only leaves Monday's block. The remaining day
                                        ' blocks do nothing, the shift-2 check still runs, and
                                        ' False stands unless shift 2 returns otherwise.
                                        Exit Try
                                    Else
                                        ' Morning part: with salida 06:00:00 and hoy 03:00:00,
                                        ' closing has not arrived yet. At hoy 07:00:00 neither
                                        ' test holds, and the test below returns True.
                                        If hoy <= horafin And salida > hoy Then
                                            pasada_cierre = False
                                            Exit Try
                                        End If
                                    End If
                                End If

                                ' Daytime shift: with salida 18:00:00, hoy 17:59:59 gives False
                                ' and hoy 18:00:00 gives True, since an exact match counts as past
                                ' closing. If no closing time was set, salida stays 00:00:00 and
                                ' this test is never true.
                                If salida > hoy Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    ' Returning here happens only when shift 2 is not active; with
                                    ' shift 2 active, shift 2 gives the answer.
                                    If Not IsDBNull(rs_3.Fields("activo2").Value) AndAlso rs_3.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            ' Err.Clear resets Visual Basic's legacy Err object. The exception
                            ' itself is only logged, and pasada_cierre keeps its current value.
                            Err.Clear()
                            ' The message names the shift and day, so a failure can be traced to
                            ' the schedule columns involved.
                            errors_log(ex.Message, "Servicio Eventos - Module2.3 - Pasada Cierre - Activo 1 -  Dia 1 -  Cuenta - " & cuenta_m3 & " num_part - " & num_part_m3)
                        End Try

                        Try
                            ' Tuesday, shift 1: the same steps as Monday on the mar_ columns and
                            ' the ret_sal_mar delay.
                            If dia_semana = 2 Then 'corresponde al martes
                                ' Example: a mar_ci1 of 20:30 gives salida 20:30:00. A stored
                                ' 00:00:00 leaves salida at whatever it held, normally the
                                ' 00:00:00 default.
                                If Not IsDBNull(rs_3.Fields("mar_ci1").Value) AndAlso Format(DateTime.Parse(rs_3.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    salida = Format(DateTime.Parse(rs_3.Fields("mar_ci1").Value.ToString), "HH:mm:ss") 'tomamos la salida del dia martes

                                    ' The delay is only applied when a closing time was found,
                                    ' because this test sits inside the closing-time branch.
                                    If Not IsDBNull(rs_3.Fields("ret_sal_mar").Value) And rs_3.Fields("ret_sal_mar").Value.ToString <> "" Then
                                        Dim retardo As String = Format(DateTime.Parse(rs_3.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss")
                                        If Format(DateTime.Parse(rs_3.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' With mar_ci1 and ret_sal_mar both non-zero, the
                                            ' delayed time from SumarHoras replaces the plain
                                            ' closing time.
                                            salida = Format(DateTime.Parse(SumarHoras(rs_3.Fields("mar_ci1").Value.ToString, rs_3.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss") 'tomamos la salida del dia martes  por retardo
                                        End If
                                    End If
                                End If

                                ' Opening time for Tuesday's first shift, read the same way as
                                ' Monday's.
                                If Not IsDBNull(rs_3.Fields("mar_ap1").Value) AndAlso Format(DateTime.Parse(rs_3.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    entrada = Format(DateTime.Parse(rs_3.Fields("mar_ap1").Value.ToString), "HH:mm:ss") 'tomamos la entrada del dia martes
                                End If


                                ' Example: mar_ap1 21:00:00 and mar_ci1 05:00:00 make entrada
                                ' greater than salida, so the overnight tests apply.
                                If entrada > salida Then 'hoy surpasa a salida y se cambio de dia

                                    Dim horafin As Date
                                    ' Same end-of-day limit as in the Monday block.
                                    horafin = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")

                                    ' hoy 21:30:00 is after entrada and before the end of the day,
                                    ' so the shift is still open.
                                    If hoy <= horafin And entrada < hoy Then 'hoy surpasa a entrada y se cambio de dia
                                        pasada_cierre = False
                                        Exit Try
                                    Else
                                        ' hoy 04:00:00 is before salida 05:00:00, so the shift is
                                        ' still open.
                                        If hoy <= horafin And salida > hoy Then
                                            pasada_cierre = False
                                            Exit Try
                                        End If
                                    End If
                                End If

                                ' Reached for daytime shifts and for overnight shifts outside both
                                ' open windows. For example, overnight 21:00 to 05:00 with hoy
                                ' 12:00:00 lands here and returns True.
                                If salida > hoy Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    If Not IsDBNull(rs_3.Fields("activo2").Value) AndAlso rs_3.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    ' Returns True when shift 2 is not active; with shift 2 active,
                                    ' shift 2 gives the answer.
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            ' Logged and swallowed. The Wednesday to Sunday blocks are skipped by
                            ' their day test, and shift 2 is checked next.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.3 - Pasada Cierre - Activo 1 -  Dia 2 -  Cuenta - " & cuenta_m3 & " num_part - " & num_part_m3)
                        End Try

                        Try
                            ' Wednesday, shift 1, on the mie_ columns.
                            If dia_semana = 3 Then 'corresponde al miercoles
                                ' A null or zero mie_ci1 leaves salida at its 00:00:00 default.
                                If Not IsDBNull(rs_3.Fields("mie_ci1").Value) AndAlso Format(DateTime.Parse(rs_3.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    salida = Format(DateTime.Parse(rs_3.Fields("mie_ci1").Value.ToString), "HH:mm:ss") 'tomamos la salida del dia miercoles

                                    ' The same delay column is used again by shift 2 on this day.
                                    If Not IsDBNull(rs_3.Fields("ret_sal_mie").Value) And rs_3.Fields("ret_sal_mie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_3.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The delayed closing time is what the comparisons
                                            ' below use.
                                            salida = Format(DateTime.Parse(SumarHoras(rs_3.Fields("mie_ci1").Value.ToString, rs_3.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss") 'tomamos la salida del dia miercoles por retardo
                                        End If
                                    End If
                                End If

                                ' If mie_ap1 is zero while mie_ci1 is set, entrada stays 00:00:00
                                ' and the shift is treated as a daytime shift ending at salida.
                                If Not IsDBNull(rs_3.Fields("mie_ap1").Value) AndAlso Format(DateTime.Parse(rs_3.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    entrada = Format(DateTime.Parse(rs_3.Fields("mie_ap1").Value.ToString), "HH:mm:ss") 'tomamos la entrada del dia miercoles
                                End If

                                ' Example with no closing time but an opening time of 09:00:00:
                                ' salida 00:00:00 is less than entrada, so this overnight branch
                                ' is taken and any hoy after 09:00:00 returns False.
                                If entrada > salida Then 'hoy surpasa a salida y se cambio de dia

                                    Dim horafin As Date
                                    horafin = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")

                                    ' The evening window runs from entrada up to, and
                                    ' including, 23:59:59.
                                    If hoy <= horafin And entrada < hoy Then 'hoy surpasa a entrada y se cambio de dia
                                        pasada_cierre = False
                                        Exit Try
                                    Else
                                        ' The morning window runs from midnight until salida.
                                        If hoy <= horafin And salida > hoy Then
                                            pasada_cierre = False
                                            Exit Try
                                        End If
                                    End If
                                End If

                                ' Example: mie_ap1 07:00:00, mie_ci1 15:00:00 and a ret_sal_mie
                                ' delay that SumarHoras turns into 15:30:00; hoy 15:10:00 gives
                                ' False here.
                                If salida > hoy Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    If Not IsDBNull(rs_3.Fields("activo2").Value) AndAlso rs_3.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    ' Ends the method with True, closing the decision for
                                    ' Wednesday.
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged with the day number 3, matching dia_semana for Wednesday.
                            errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_cierre - activo 1 - dia 3 - " & cuenta_m3 & " num_part: " & num_part_m3)
                        End Try

                        Try
                            ' Thursday, shift 1, on the jue_ columns and the ret_sal_jue delay.
                            If dia_semana = 4 Then 'corresponde al jueves
                                ' Both sides are compared as "HH:mm:ss" text, so a closing time
                                ' stored with a date part still counts as unset when its time is
                                ' midnight.
                                If Not IsDBNull(rs_3.Fields("jue_ci1").Value) AndAlso Format(DateTime.Parse(rs_3.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    salida = Format(DateTime.Parse(rs_3.Fields("jue_ci1").Value.ToString), "HH:mm:ss") 'tomamos la salida del dia jueves

                                    ' An empty-string delay is skipped the same way as a null one.
                                    If Not IsDBNull(rs_3.Fields("ret_sal_jue").Value) And rs_3.Fields("ret_sal_jue").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_3.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Order of replacement: salida first takes jue_ci1,
                                            ' then this line overwrites it with the delayed time
                                            ' when a non-zero delay exists.
                                            salida = Format(DateTime.Parse(SumarHoras(rs_3.Fields("jue_ci1").Value.ToString, rs_3.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss") 'tomamos la salida del dia jueves por retardo
                                        End If
                                    End If
                                End If

                                ' Opening time for Thursday's first shift.
                                If Not IsDBNull(rs_3.Fields("jue_ap1").Value) AndAlso Format(DateTime.Parse(rs_3.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    entrada = Format(DateTime.Parse(rs_3.Fields("jue_ap1").Value.ToString), "HH:mm:ss") 'tomamos la entrada del dia jueves
                                End If

                                ' Example: jue_ap1 18:00:00 and jue_ci1 02:00:00 take this
                                ' overnight branch.
                                If entrada > salida Then 'hoy surpasa a salida y se cambio de dia

                                    Dim horafin As Date
                                    horafin = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")

                                    ' With that schedule, hoy 19:45:00 is inside the evening
                                    ' window and returns False.
                                    If hoy <= horafin And entrada < hoy Then 'hoy surpasa a entrada y se cambio de dia
                                        pasada_cierre = False
                                        Exit Try
                                    Else
                                        ' hoy 01:30:00 is before salida 02:00:00 and returns
                                        ' False.
                                        If hoy <= horafin And salida > hoy Then
                                            pasada_cierre = False
                                            Exit Try
                                        End If
                                    End If
                                End If

                                ' hoy 10:00:00 fails both overnight tests and arrives here. salida
                                ' 02:00:00 is not greater, so the result is True.
                                If salida > hoy Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    If Not IsDBNull(rs_3.Fields("activo2").Value) AndAlso rs_3.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    ' True ends the method when shift 2 is not active; with shift 2
                                    ' active, shift 2 gives the answer.
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' After this, the Friday to Sunday blocks are skipped by their day
                            ' test.
                            errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_cierre - activo 1 - dia 4 - " & cuenta_m3 & " num_part: " & num_part_m3)
                        End Try

                        Try

                            ' Friday, shift 1, on the vie_ columns.
                            If dia_semana = 5 Then 'corresponde al viernes
                                ' The closing time is checked before the opening time because the
                                ' delay is attached to the closing time.
                                If Not IsDBNull(rs_3.Fields("vie_ci1").Value) AndAlso Format(DateTime.Parse(rs_3.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    salida = Format(DateTime.Parse(rs_3.Fields("vie_ci1").Value.ToString), "HH:mm:ss") 'tomamos la salida del dia viernes

                                    ' A delay field holding an empty string is treated like a null
                                    ' one and skipped.
                                    If Not IsDBNull(rs_3.Fields("ret_sal_vie").Value) And rs_3.Fields("ret_sal_vie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_3.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The time returned by SumarHoras becomes Friday's
                                            ' effective closing time.
                                            salida = Format(DateTime.Parse(SumarHoras(rs_3.Fields("vie_ci1").Value.ToString, rs_3.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss") 'tomamos la salida del dia viernes por retardo
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rs_3.Fields("vie_ap1").Value) AndAlso Format(DateTime.Parse(rs_3.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Opening time for Friday's first shift.
                                    entrada = Format(DateTime.Parse(rs_3.Fields("vie_ap1").Value.ToString), "HH:mm:ss") 'tomamos la entrada del dia viernes
                                End If


                                ' Overnight Friday, for example open 20:00:00 and close 02:00:00.
                                ' After midnight, dia_semana is 6 and the Saturday block runs
                                ' instead, so the morning test here only covers the early hours of
                                ' Friday itself.
                                If entrada > salida Then 'hoy surpasa a salida y se cambio de dia

                                    Dim horafin As Date
                                    horafin = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")

                                    ' Friday evening after entrada: still open.
                                    If hoy <= horafin And entrada < hoy Then 'hoy surpasa a entrada y se cambio de dia
                                        pasada_cierre = False
                                        Exit Try
                                    Else
                                        ' Friday before salida: still open.
                                        If hoy <= horafin And salida > hoy Then
                                            pasada_cierre = False
                                            Exit Try
                                        End If
                                    End If
                                End If

                                ' Daytime Friday, for example 08:00 to 17:00 with hoy 17:00:00:
                                ' salida is not greater than hoy, so the result is True.
                                If salida > hoy Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    If Not IsDBNull(rs_3.Fields("activo2").Value) AndAlso rs_3.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    ' Returns True immediately.
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged with day 5; the method continues to the Saturday and Sunday
                            ' tests and then shift 2.
                            errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_cierre - activo 1 - dia 5 - " & cuenta_m3 & " num_part: " & num_part_m3)
                        End Try

                        Try
                            ' Saturday, shift 1, on the sab_ columns.
                            If dia_semana = 6 Then 'corresponde al sabado
                                ' When sab_ci1 is set, its time becomes the closing time below.
                                If Not IsDBNull(rs_3.Fields("sab_ci1").Value) AndAlso Format(DateTime.Parse(rs_3.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    ' Plain closing time, possibly replaced by the delayed time
                                    ' below.
                                    salida = Format(DateTime.Parse(rs_3.Fields("sab_ci1").Value.ToString), "HH:mm:ss") 'tomamos la salida del dia sabado

                                    If Not IsDBNull(rs_3.Fields("ret_sal_sab").Value) And rs_3.Fields("ret_sal_sab").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_3.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Delayed Saturday closing time from SumarHoras.
                                            salida = Format(DateTime.Parse(SumarHoras(rs_3.Fields("sab_ci1").Value.ToString, rs_3.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss") 'tomamos la salida del dia sabado por retardo
                                        End If
                                    End If
                                End If

                                ' Opening time for Saturday's first shift.
                                If Not IsDBNull(rs_3.Fields("sab_ap1").Value) AndAlso Format(DateTime.Parse(rs_3.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    entrada = Format(DateTime.Parse(rs_3.Fields("sab_ap1").Value.ToString), "HH:mm:ss") 'tomamos la entrada del dia sabado
                                End If

                                ' The overnight branch is taken only when entrada is strictly
                                ' greater; equal times fall through to the daytime test.
                                If entrada > salida Then 'hoy surpasa a salida y se cambio de dia

                                    Dim horafin As Date
                                    horafin = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")

                                    ' Evening window of an overnight Saturday shift.
                                    If hoy <= horafin And entrada < hoy Then 'hoy surpasa a entrada y se cambio de dia
                                        pasada_cierre = False
                                        Exit Try
                                    Else
                                        ' Morning window, before the delayed or plain closing
                                        ' time.
                                        If hoy <= horafin And salida > hoy Then
                                            pasada_cierre = False
                                            Exit Try
                                        End If
                                    End If
                                End If

                                ' At hoy 23:59:59 the evening test above still applies, since hoy
                                ' equals horafin, so an overnight shift open since entrada gives
                                ' False there and this test is not reached.
                                If salida > hoy Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    If Not IsDBNull(rs_3.Fields("activo2").Value) AndAlso rs_3.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    ' True for Saturday ends the method.
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged with day 6 and the account details.
                            errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_cierre - activo 1 - dia 6 - " & cuenta_m3 & " num_part: " & num_part_m3)
                        End Try

                        Try
                            ' Sunday is 7 because of the Monday-first week set at the top.
                            If dia_semana = 7 Then 'corresponde al domingo
                                ' Sunday's closing time, same rules as the other days.
                                If Not IsDBNull(rs_3.Fields("dom_ci1").Value) AndAlso Format(DateTime.Parse(rs_3.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    salida = Format(DateTime.Parse(rs_3.Fields("dom_ci1").Value.ToString), "HH:mm:ss") 'tomamos la salida del dia Domingo

                                    ' ret_sal_dom is Sunday's delay column.
                                    If Not IsDBNull(rs_3.Fields("ret_sal_dom").Value) And rs_3.Fields("ret_sal_dom").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_3.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Delayed Sunday closing time replaces the plain one.
                                            salida = Format(DateTime.Parse(SumarHoras(rs_3.Fields("dom_ci1").Value.ToString, rs_3.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss") 'tomamos la salida del dia Domingo por retardo
                                        End If
                                    End If
                                End If

                                ' Opening time for Sunday's first shift.
                                If Not IsDBNull(rs_3.Fields("dom_ap1").Value) AndAlso Format(DateTime.Parse(rs_3.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    entrada = Format(DateTime.Parse(rs_3.Fields("dom_ap1").Value.ToString), "HH:mm:ss") 'tomamos la entrada del dia domingo
                                End If


                                ' Example: dom_ap1 22:00:00 and dom_ci1 06:00:00 take the
                                ' overnight branch.
                                If entrada > salida Then 'hoy surpasa a salida y se cambio de dia

                                    Dim horafin As Date
                                    horafin = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")

                                    ' hoy 22:30:00 is inside the evening window and returns False.
                                    If hoy <= horafin And entrada < hoy Then 'hoy surpasa a entrada y se cambio de dia
                                        pasada_cierre = False
                                        Exit Try
                                    Else
                                        ' hoy 05:00:00 is before salida 06:00:00 and returns
                                        ' False.
                                        If hoy <= horafin And salida > hoy Then
                                            pasada_cierre = False
                                            Exit Try
                                        End If
                                    End If
                                End If

                                ' Daytime Sunday, or overnight outside both windows, is decided
                                ' here.
                                If salida > hoy Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    If Not IsDBNull(rs_3.Fields("activo2").Value) AndAlso rs_3.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    ' True ends the method when shift 2 is not active; with shift 2
                                    ' active, shift 2 gives the answer.
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Last shift-1 block. After it, the method moves on to the activo2
                            ' flag.
                            errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_cierre - activo 1 - dia 7 - " & cuenta_m3 & " num_part: " & num_part_m3)
                        End Try

                    End If
                End If

                ' Reached when shift 1 is inactive, did not apply today, left its block with
                ' False, found closing passed with shift 2 active, or failed. entrada and
                ' salida still hold whatever shift 1 set.
                If Not IsDBNull(rs_3.Fields("activo2").Value) Then
                    ' Same textual "True" test as activo1.
                    If rs_3.Fields("activo2").Value.ToString = "True" Then

                        ' Unlike shift 1, every outcome in these blocks ends the method, so the
                        ' block matching today gives the final answer.
                        Try
                            ' Monday, shift 2, using lun_ci2 and lun_ap2.
                            If dia_semana = 1 Then 'corresponde al lunes
                                ' If lun_ci2 is zero, salida keeps shift 1's Monday value if one
                                ' was read, and otherwise 00:00:00.
                                If Not IsDBNull(rs_3.Fields("lun_ci2").Value) AndAlso Format(DateTime.Parse(rs_3.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    salida = Format(DateTime.Parse(rs_3.Fields("lun_ci2").Value.ToString), "HH:mm:ss") 'tomamos la salida del dia lunes
                                    ' Shift 2 shares the day's single delay column, ret_sal_lun,
                                    ' with shift 1.
                                    If Not IsDBNull(rs_3.Fields("ret_sal_lun").Value) And rs_3.Fields("ret_sal_lun").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_3.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The delay is added to the second shift's closing
                                            ' time, not the first's.
                                            salida = Format(DateTime.Parse(SumarHoras(rs_3.Fields("lun_ci2").Value.ToString, rs_3.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss") 'tomamos la salida del dia lunes por retardo
                                        End If
                                    End If
                                End If

                                ' If lun_ap2 is zero, entrada keeps shift 1's Monday opening time,
                                ' if any.
                                If Not IsDBNull(rs_3.Fields("lun_ap2").Value) AndAlso Format(DateTime.Parse(rs_3.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    entrada = Format(DateTime.Parse(rs_3.Fields("lun_ap2").Value.ToString), "HH:mm:ss") 'tomamos la entrada del dia lunes
                                End If

                                ' Example: lun_ap2 23:00:00 and lun_ci2 07:00:00 form an overnight
                                ' second shift.
                                If entrada > salida Then 'hoy surpasa a salida y se cambio de dia

                                    Dim horafin As Date
                                    ' Same end-of-day limit as in the shift-1 blocks.
                                    horafin = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")

                                    ' hoy 23:20:00 is inside the evening window.
                                    If hoy <= horafin And entrada < hoy Then 'hoy surpasa a entrada y se cambio de dia
                                        pasada_cierre = False
                                        ' Returns False straight away, in contrast with the Exit
                                        ' Try used by shift 1.
                                        Exit Function
                                    Else
                                        ' hoy 06:00:00 is before salida 07:00:00.
                                        If hoy <= horafin And salida > hoy Then
                                            pasada_cierre = False
                                            Exit Function
                                        End If
                                    End If
                                End If

                                ' Example: lun_ap2 14:00:00 and lun_ci2 22:00:00 with hoy 22:15:00
                                ' give True.
                                If salida > hoy Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            ' A failure here leaves the result at False. The later day blocks do
                            ' not match today, so the method ends at the close below.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_cierre - activo 2 - dia 1 - " & cuenta_m3 & " num_part: " & num_part_m3)
                        End Try

                        Try
                            ' Tuesday, shift 2, on the mar_ columns ending in 2.
                            If dia_semana = 2 Then 'corresponde al martes
                                ' A zero or null mar_ci2 keeps salida from the Tuesday shift-1
                                ' block.
                                If Not IsDBNull(rs_3.Fields("mar_ci2").Value) AndAlso Format(DateTime.Parse(rs_3.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    ' Second-shift closing time for Tuesday.
                                    salida = Format(DateTime.Parse(rs_3.Fields("mar_ci2").Value.ToString), "HH:mm:ss") 'tomamos la salida del dia martes

                                    If Not IsDBNull(rs_3.Fields("ret_sal_mar").Value) And rs_3.Fields("ret_sal_mar").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_3.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The Tuesday delay from ret_sal_mar applies to this
                                            ' shift too.
                                            salida = Format(DateTime.Parse(SumarHoras(rs_3.Fields("mar_ci2").Value.ToString, rs_3.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss") 'tomamos la salida del dia martes por retardo
                                        End If
                                    End If
                                End If

                                ' Opening time for the second Tuesday shift.
                                If Not IsDBNull(rs_3.Fields("mar_ap2").Value) AndAlso Format(DateTime.Parse(rs_3.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    entrada = Format(DateTime.Parse(rs_3.Fields("mar_ap2").Value.ToString), "HH:mm:ss") 'tomamos la entrada del dia martes
                                End If

                                ' Overnight test, using entrada and salida as they stand after the
                                ' shift-2 reads.
                                If entrada > salida Then 'hoy surpasa a salida y se cambio de dia

                                    Dim horafin As Date
                                    horafin = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")

                                    ' Evening window of an overnight second shift.
                                    If hoy <= horafin And entrada < hoy Then 'hoy surpasa a entrada y se cambio de dia
                                        pasada_cierre = False
                                        Exit Function
                                    Else
                                        ' Morning window before the second shift's closing time.
                                        If hoy <= horafin And salida > hoy Then
                                            pasada_cierre = False
                                            Exit Function
                                        End If
                                    End If
                                End If

                                ' For example, 16:00 to 23:00 with hoy 20:00:00 returns False.
                                If salida > hoy Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    ' True is final; nothing else is evaluated.
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged as shift 2, day 2.
                            errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_cierre - activo 2 - dia 2 - " & cuenta_m3 & " num_part: " & num_part_m3)
                        End Try

                        Try
                            ' Wednesday, shift 2, on the mie_ columns ending in 2.
                            If dia_semana = 3 Then 'corresponde al miercoles
                                ' Non-zero mie_ci2 sets the closing time.
                                If Not IsDBNull(rs_3.Fields("mie_ci2").Value) AndAlso Format(DateTime.Parse(rs_3.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    salida = Format(DateTime.Parse(rs_3.Fields("mie_ci2").Value.ToString), "HH:mm:ss") 'tomamos la salida del dia miercoles

                                    If Not IsDBNull(rs_3.Fields("ret_sal_mie").Value) And rs_3.Fields("ret_sal_mie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_3.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Delayed closing time from ret_sal_mie.
                                            salida = Format(DateTime.Parse(SumarHoras(rs_3.Fields("mie_ci2").Value.ToString, rs_3.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss") 'tomamos la salida del dia miercoles por retardo
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rs_3.Fields("mie_ap2").Value) AndAlso Format(DateTime.Parse(rs_3.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Opening time for the second Wednesday shift.
                                    entrada = Format(DateTime.Parse(rs_3.Fields("mie_ap2").Value.ToString), "HH:mm:ss") 'tomamos la entrada del dia miercoles

                                End If

                                ' For example, mie_ap2 20:00:00 and mie_ci2 04:00:00 take the
                                ' overnight tests.
                                If entrada > salida Then 'hoy surpasa a salida y se cambio de dia

                                    Dim horafin As Date
                                    horafin = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")

                                    ' hoy 21:00:00 returns False here.
                                    If hoy <= horafin And entrada < hoy Then 'hoy surpasa a entrada y se cambio de dia
                                        pasada_cierre = False
                                        Exit Function
                                    Else
                                        ' hoy 03:00:00 returns False here.
                                        If hoy <= horafin And salida > hoy Then
                                            pasada_cierre = False
                                            Exit Function
                                        End If
                                    End If
                                End If

                                ' hoy 12:00:00 with that overnight schedule reaches this test and
                                ' returns True.
                                If salida > hoy Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged as shift 2, day 3.
                            errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_cierre - activo 2 - dia 3 - " & cuenta_m3 & " num_part: " & num_part_m3)
                        End Try

                        Try
                            ' Thursday, shift 2, on the jue_ columns ending in 2.
                            If dia_semana = 4 Then 'corresponde al jueves
                                ' Closing time for the second Thursday shift.
                                If Not IsDBNull(rs_3.Fields("jue_ci2").Value) AndAlso Format(DateTime.Parse(rs_3.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    salida = Format(DateTime.Parse(rs_3.Fields("jue_ci2").Value.ToString), "HH:mm:ss") 'tomamos la salida del dia jueves

                                    If Not IsDBNull(rs_3.Fields("ret_sal_jue").Value) And rs_3.Fields("ret_sal_jue").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_3.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Delayed closing time from ret_sal_jue.
                                            salida = Format(DateTime.Parse(SumarHoras(rs_3.Fields("jue_ci2").Value.ToString, rs_3.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss") 'tomamos la salida del dia jueves por retardo
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rs_3.Fields("jue_ap2").Value) AndAlso Format(DateTime.Parse(rs_3.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Opening time for the second Thursday shift.
                                    entrada = Format(DateTime.Parse(rs_3.Fields("jue_ap2").Value.ToString), "HH:mm:ss") 'tomamos la entrada del dia jueves
                                End If

                                ' Overnight check for the second Thursday shift.
                                If entrada > salida Then 'hoy surpasa a salida y se cambio de dia

                                    Dim horafin As Date
                                    horafin = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")

                                    ' Evening window.
                                    If hoy <= horafin And entrada < hoy Then 'hoy surpasa a entrada y se cambio de dia
                                        pasada_cierre = False
                                        Exit Function
                                    Else
                                        ' Morning window.
                                        If hoy <= horafin And salida > hoy Then
                                            pasada_cierre = False
                                            Exit Function
                                        End If
                                    End If
                                End If

                                ' Daytime decision: False until salida, True from salida on.
                                If salida > hoy Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged as shift 2, day 4.
                            errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_cierre - activo 2 - dia 4 - " & cuenta_m3 & " num_part: " & num_part_m3)
                        End Try

                        Try
                            ' Friday, shift 2, on the vie_ columns ending in 2.
                            If dia_semana = 5 Then 'corresponde al viernes

                                ' A zero vie_ci2 leaves salida as the Friday shift-1 value or
                                ' 00:00:00.
                                If Not IsDBNull(rs_3.Fields("vie_ci2").Value) AndAlso Format(DateTime.Parse(rs_3.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    salida = Format(DateTime.Parse(rs_3.Fields("vie_ci2").Value.ToString), "HH:mm:ss") 'tomamos la salida del dia viernes

                                    If Not IsDBNull(rs_3.Fields("ret_sal_vie").Value) And rs_3.Fields("ret_sal_vie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_3.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Delayed closing time from ret_sal_vie.
                                            salida = Format(DateTime.Parse(SumarHoras(rs_3.Fields("vie_ci2").Value.ToString, rs_3.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss") 'tomamos la salida del dia viernes por retardo
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rs_3.Fields("vie_ap2").Value) AndAlso Format(DateTime.Parse(rs_3.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Opening time for the second Friday shift.
                                    entrada = Format(DateTime.Parse(rs_3.Fields("vie_ap2").Value.ToString), "HH:mm:ss") 'tomamos la entrada del dia viernes
                                End If

                                ' Overnight check for the second Friday shift.
                                If entrada > salida Then 'hoy surpasa a salida y se cambio de dia

                                    Dim horafin As Date
                                    horafin = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")

                                    ' Evening window up to 23:59:59.
                                    If hoy <= horafin And entrada < hoy Then 'hoy surpasa a entrada y se cambio de dia
                                        pasada_cierre = False
                                        Exit Function
                                    Else
                                        ' Morning window up to salida.
                                        If hoy <= horafin And salida > hoy Then
                                            pasada_cierre = False
                                            Exit Function
                                        End If
                                    End If
                                End If

                                ' Example: vie_ap2 15:00:00 and vie_ci2 21:00:00 with hoy 21:00:00
                                ' give True.
                                If salida > hoy Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged as shift 2, day 5.
                            errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_cierre - activo 2 - dia 5 - " & cuenta_m3 & " num_part: " & num_part_m3)
                        End Try

                        Try
                            ' Saturday, shift 2, on the sab_ columns ending in 2.
                            If dia_semana = 6 Then 'corresponde al sabado
                                ' Closing time for the second Saturday shift.
                                If Not IsDBNull(rs_3.Fields("sab_ci2").Value) AndAlso Format(DateTime.Parse(rs_3.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    salida = Format(DateTime.Parse(rs_3.Fields("sab_ci2").Value.ToString), "HH:mm:ss") 'tomamos la salida del dia sabado

                                    If Not IsDBNull(rs_3.Fields("ret_sal_sab").Value) And rs_3.Fields("ret_sal_sab").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_3.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Delayed closing time from ret_sal_sab.
                                            salida = Format(DateTime.Parse(SumarHoras(rs_3.Fields("sab_ci2").Value.ToString, rs_3.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss") 'tomamos la salida del dia sabado por retardo
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rs_3.Fields("sab_ap2").Value) AndAlso Format(DateTime.Parse(rs_3.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Opening time for the second Saturday shift.
                                    entrada = Format(DateTime.Parse(rs_3.Fields("sab_ap2").Value.ToString), "HH:mm:ss") 'tomamos la entrada del dia sabado

                                End If

                                ' Overnight check for the second Saturday shift.
                                If entrada > salida Then 'hoy surpasa a salida y se cambio de dia

                                    Dim horafin As Date
                                    horafin = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")

                                    ' Evening window.
                                    If hoy <= horafin And entrada < hoy Then 'hoy surpasa a entrada y se cambio de dia
                                        pasada_cierre = False
                                        Exit Function
                                    Else
                                        ' Morning window.
                                        If hoy <= horafin And salida > hoy Then
                                            pasada_cierre = False
                                            Exit Function
                                        End If
                                    End If
                                End If


                                ' Final daytime decision for Saturday.
                                If salida > hoy Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged as shift 2, day 6.
                            errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_cierre - activo 2 - dia 6 - " & cuenta_m3 & " num_part: " & num_part_m3)
                        End Try

                        Try
                            ' Sunday, shift 2, the last block that can decide the result.
                            If dia_semana = 7 Then 'corresponde al domingo
                                ' Closing time for the second Sunday shift.
                                If Not IsDBNull(rs_3.Fields("dom_ci2").Value) AndAlso Format(DateTime.Parse(rs_3.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    salida = Format(DateTime.Parse(rs_3.Fields("dom_ci2").Value.ToString), "HH:mm:ss") 'tomamos la salida del dia Domingo

                                    If Not IsDBNull(rs_3.Fields("ret_sal_dom").Value) And rs_3.Fields("ret_sal_dom").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_3.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Delayed closing time from ret_sal_dom.
                                            salida = Format(DateTime.Parse(SumarHoras(rs_3.Fields("dom_ci2").Value.ToString, rs_3.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss") 'tomamos la salida del dia Domingo por retardo
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rs_3.Fields("dom_ap2").Value) AndAlso Format(DateTime.Parse(rs_3.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Opening time for the second Sunday shift.
                                    entrada = Format(DateTime.Parse(rs_3.Fields("dom_ap2").Value.ToString), "HH:mm:ss") 'tomamos la entrada del dia domingo
                                End If

                                ' Overnight check for the second Sunday shift.
                                If entrada > salida Then 'hoy surpasa a salida y se cambio de dia

                                    Dim horafin As Date
                                    horafin = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")

                                    ' Evening window.
                                    If hoy <= horafin And entrada < hoy Then 'hoy surpasa a entrada y se cambio de dia
                                        pasada_cierre = False
                                        Exit Function
                                    Else
                                        ' Morning window.
                                        If hoy <= horafin And salida > hoy Then
                                            pasada_cierre = False
                                            Exit Function
                                        End If
                                    End If
                                End If


                                ' Final daytime decision for Sunday.
                                If salida > hoy Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged as shift 2, day 7; execution then reaches the close below.
                            errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_cierre - activo 2 - dia 7     - " & cuenta_m3 & " num_part: " & num_part_m3)
                        End Try
                    End If
                End If

            End If

            ' Reached when no row matched, neither shift flag applied, no day block returned, or a
            ' day block failed. The recordset is closed on this path.
            rs_3.Close()
            ' Overwrites any earlier value, so this path always returns False.
            pasada_cierre = False


        Catch ex As Exception
            ' Outer handler for failures outside the day blocks, such as the query itself failing.
            Err.Clear()
            ' The recordset is closed only when it is open: State 0 means closed, so any larger
            ' value means it was opened.
            If Not rs_3 Is Nothing Then
                If rs_3.State > 0 Then
                    rs_3.Filter = ""
                    rs_3.Close()
                End If
                ' Drops the reference to the recordset.
                rs_3 = Nothing
            End If

            ' Two entries are written: this one with the account and partition, the next one with
            ' only the method name.
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - Pasada Cierre -  -  Cuenta - " & cuenta_m3 & " num_part - " & num_part_m3)
            ' No result is assigned here, so the function returns the False set at the start.
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_cierre")
        Finally
            If Not rs_3 Is Nothing AndAlso rs_3.State > 0 Then rs_3.Close()
        End Try

    End Function

#End Region

End Module
