' Option Strict Off is what lets the HH:mm:ss strings below be assigned straight to Date
' variables. The function decides whether the current local time of day has passed a stored weekly
' schedule. It reads one horario row for a cuenta_mst and num_part pair and returns True once
' today's opening time (moved by that day's delay) has passed, today's closing time has passed, or
' no opening is set. Today's weekday picks the column set (lun, mar, mie, jue, vie, sab, dom).
' Schedule 1 is tested first and schedule 2 is tested only when schedule 1 did not return True. A
' failing day block is logged through errors_log and skipped, and a failure outside those blocks
' is logged and leaves the result False.
Option Strict Off
Option Explicit On


Module Module2_9

    ''' <summary>
    ''' Returns True from the first checked block whose opening is null or midnight, or whose
    ''' current time is later than the delayed opening or later than the closing. A schedule 1 block
    ''' whose closing has passed while schedule 2 is active hands the decision to schedule 2 instead
    ''' of returning. Returns False when no row matches, when neither schedule flag reads "True",
    ''' when no checked block triggers, or when the query fails.
    ''' </summary>
    Private Function pasada_apert(ByVal cuenta_m9 As String, ByVal num_part_m9 As String) As Boolean

        ' Today's opening time of day, moved later by the day's delay when one is set. It starts
        ' at the Date default of midnight and is never reset, so a schedule 2 block with a null or
        ' midnight opening keeps whatever schedule 1 stored here.
        Dim apertura As Date
        ' Today's closing time of day. When the closing column is null or midnight it is not
        ' assigned and keeps its previous value, which is the Date default 00:00:00 if nothing set
        ' it. For example, with no closing set, at 08:00:00 the test cierre < actual is true, so
        ' the closing counts as passed.
        Dim cierre As Date

        ' Monday-based weekday from Weekday(Now, FirstDayOfWeek.Monday): 1 is Monday through 7
        ' Sunday, which selects the lun, mar, mie, jue, vie, sab or dom columns.
        Dim Dia_num As Integer


        ' Recordset filled by Cmd_Hora. Every exit path, including the early Exit Function
        ' returns, ends in the Finally block, which closes it if it is still open.
        Dim Rs_Hora As New ADODB.Recordset
        Dim Cmd_Hora As New ADODB.Command
        ' Current local time of day, compared against apertura and cierre with the strict <
        ' operator.
        Dim actual As Date

        ' Starts False and is set True only immediately before an Exit Function, so any path that
        ' runs through all the blocks returns False.
        pasada_apert = False

        Try

            'dia de la semana
            'que dia es hoy
            Dia_num = Weekday(Now, FirstDayOfWeek.Monday)

            ' Formatting to HH:mm:ss and letting the string convert back to Date drops the
            ' calendar date. A current time of 14:05:30 becomes 14:05:30 on the same base date
            ' that the parsed schedule times get, so the comparisons below are between times of
            ' day only. The UTC round trip still yields local time.
            actual = Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss")

            ' The query runs on the connection held in dbs. If it fails here or at Open, the outer
            ' Catch logs the error and the result stays False.
            Cmd_Hora.ActiveConnection = dbs
            ' The two ? placeholders are filled by position from the parameters appended next:
            ' cuenta_mst first, then num_part.
            Cmd_Hora.CommandText = "select * from horario where cuenta_mst = ? and num_part = ?"
            ' Appending an empty string turns a Nothing argument into "", so the parameter always
            ' carries a string value, sent as adVarChar of up to 255 characters.
            Cmd_Hora.Parameters.Append(Cmd_Hora.CreateParameter("cuenta_mst", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, cuenta_m9 & ""))
            Cmd_Hora.Parameters.Append(Cmd_Hora.CreateParameter("num_part", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, num_part_m9 & ""))
            ' Opened read-only. Only the current (first) row is ever read, so if several rows
            ' match the pair, the others are ignored.
            Rs_Hora.Open(Cmd_Hora, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' With no matching row, both schedule sections are skipped and the function returns
            ' False.
            If Not Rs_Hora.EOF Then
                ''''''''''''''''''''''''''''''''''''
                'Inicio Horario 1
                ''''''''''''''''''''''''''''''''''''
                If IsDBNull(Rs_Hora("activo1").Value) = False Then
                    ' The flag is compared as text: a boolean field renders as "True". The
                    ' IsDBNull check above keeps a null flag from reaching this comparison.
                    If Rs_Hora("activo1").Value.ToString = "True" Then

                        'Lunes
                        If Dia_num = 1 Then
                            ' Each weekday block has its own Try. An unparsable time or a missing
                            ' column is logged and skipped, and evaluation still moves on to the
                            ' schedule 2 section instead of failing the whole call.
                            Try
                                ' A null value or a time that formats as 00:00:00 means Monday has
                                ' no opening in schedule 1. Only a real time is parsed and stored.
                                If Not IsDBNull(Rs_Hora("lun_ap1").Value) AndAlso Format(DateTime.Parse(Rs_Hora("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    ' Parsing the field text and formatting it back to HH:mm:ss
                                    ' strips any date part, matching how actual was built.
                                    apertura = Format(DateTime.Parse(Rs_Hora("lun_ap1").Value.ToString), "HH:mm:ss")

                                    'agrega tiempo de descanso o retardo de apertura para lunes
                                    If Not IsDBNull(Rs_Hora("ret_ape_lun").Value) And Rs_Hora("ret_ape_lun").Value.ToString <> "" AndAlso Format(DateTime.Parse(Rs_Hora("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        ' The delay is used only when its column is not null, not
                                        ' empty and not 00:00:00. The plain And still evaluates
                                        ' the empty-text test on a null value; this is harmless
                                        ' because DBNull renders as empty text. The AndAlso keeps
                                        ' DateTime.Parse away from null or empty text. The text
                                        ' SumarHoras returns for the opening and the delay
                                        ' replaces the plain opening.
                                        apertura = Format(DateTime.Parse(SumarHoras(Rs_Hora("lun_ap1").Value.ToString, Rs_Hora("ret_ape_lun").Value.ToString)), "HH:mm:ss")

                                    End If

                                End If
                                ' The closing follows the same rule that midnight means unset.
                                ' When it is skipped, cierre keeps its previous value.
                                If Not IsDBNull(Rs_Hora("lun_ci1").Value) AndAlso Format(DateTime.Parse(Rs_Hora("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    cierre = Format(DateTime.Parse(Rs_Hora("lun_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' Or and OrElse share one precedence level and run left to right,
                                ' so the null check only spares the parse of lun_ap1; both time
                                ' comparisons always run. Example: opening 09:00 with a delay that
                                ' SumarHoras turns into 09:15, closing 18:00. At 08:50 nothing
                                ' holds and the block falls through. At 10:00 apertura < actual
                                ' holds. At 19:00 both comparisons hold.
                                If IsDBNull(Rs_Hora("lun_ap1").Value) OrElse Format(DateTime.Parse(Rs_Hora("lun_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or apertura < actual Or cierre < actual Then
                                    ' When schedule 2 is also active and schedule 1 has already
                                    ' closed, the decision is left to schedule 2. At 19:00 with a
                                    ' closing of 18:00 this block exits instead of returning True,
                                    ' while at 10:00 it returns True regardless of schedule 2. A
                                    ' null activo2 renders as empty text and does not match.
                                    If Rs_Hora("activo2").Value.ToString = "True" Then
                                        If cierre < actual Then
                                            ' Exit Try leaves only this day's Try. The other
                                            ' weekday tests do not match, so control reaches the
                                            ' schedule 2 section with apertura and cierre still
                                            ' holding Monday's schedule 1 values.
                                            Exit Try
                                        End If
                                    End If

                                    ' Returning here still runs the outer Finally, which closes
                                    ' Rs_Hora.
                                    pasada_apert = True
                                    Exit Function

                                End If
                            Catch ex As Exception
                                ' Clearing Err keeps the caught error from staying visible through
                                ' the legacy Err object after the block is skipped.
                                Err.Clear()
                                ' The context text tags schedule 1 and weekday 1 together with the
                                ' account and num_part. This is how the log tells the fourteen day
                                ' blocks apart.
                                Call errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_apert - activo 1 - dia 1 - " & cuenta_m9 & " num_part: " & num_part_m9)
                            End Try
                        End If

                        'Martes
                        If Dia_num = 2 Then
                            ' Tuesday repeats the Monday logic with the mar_ap1, mar_ci1 and
                            ' ret_ape_mar columns.
                            Try
                                If Not IsDBNull(Rs_Hora("mar_ap1").Value) AndAlso Format(DateTime.Parse(Rs_Hora("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    apertura = Format(DateTime.Parse(Rs_Hora("mar_ap1").Value.ToString), "HH:mm:ss")


                                    'agrega tiempo de descanso o retardo de apertura para martes
                                    If Not IsDBNull(Rs_Hora("ret_ape_mar").Value) And Rs_Hora("ret_ape_mar").Value.ToString <> "" AndAlso Format(DateTime.Parse(Rs_Hora("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        apertura = Format(DateTime.Parse(SumarHoras(Rs_Hora("mar_ap1").Value.ToString, Rs_Hora("ret_ape_mar").Value.ToString)), "HH:mm:ss")

                                    End If

                                End If
                                If Not IsDBNull(Rs_Hora("mar_ci1").Value) AndAlso Format(DateTime.Parse(Rs_Hora("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    cierre = Format(DateTime.Parse(Rs_Hora("mar_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' Example for Tuesday with opening 08:00, no delay and closing
                                ' 14:00. At 07:30 the block falls through. At exactly 08:00:00 it
                                ' still falls through because the comparison is strict. From
                                ' 08:00:01 on it returns True.
                                If IsDBNull(Rs_Hora("mar_ap1").Value) OrElse Format(DateTime.Parse(Rs_Hora("mar_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or apertura < actual Or cierre < actual Then
                                    ' The hand-off to schedule 2 depends only on the closing
                                    ' having passed, not on the opening.
                                    If Rs_Hora("activo2").Value.ToString = "True" Then
                                        If cierre < actual Then
                                            Exit Try
                                        End If
                                    End If

                                    pasada_apert = True
                                    Exit Function

                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' Tagged as dia 2 so Tuesday failures can be found in the log.
                                Call errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_apert - activo 1 - dia 2 - " & cuenta_m9 & " num_part: " & num_part_m9)
                            End Try
                        End If

                        'Miércoles
                        If Dia_num = 3 Then
                            ' Wednesday uses the mie_ columns inside its own Try.
                            Try
                                If Not IsDBNull(Rs_Hora("mie_ap1").Value) AndAlso Format(DateTime.Parse(Rs_Hora("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    apertura = Format(DateTime.Parse(Rs_Hora("mie_ap1").Value.ToString), "HH:mm:ss")


                                    'agrega tiempo de descanso o retardo de apertura para miércoles
                                    If Not IsDBNull(Rs_Hora("ret_ape_mie").Value) And Rs_Hora("ret_ape_mie").Value.ToString <> "" AndAlso Format(DateTime.Parse(Rs_Hora("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        apertura = Format(DateTime.Parse(SumarHoras(Rs_Hora("mie_ap1").Value.ToString, Rs_Hora("ret_ape_mie").Value.ToString)), "HH:mm:ss")

                                    End If

                                End If
                                If Not IsDBNull(Rs_Hora("mie_ci1").Value) AndAlso Format(DateTime.Parse(Rs_Hora("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    cierre = Format(DateTime.Parse(Rs_Hora("mie_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' If mie_ap1 is null, the condition is true at once without
                                ' parsing it. A Wednesday without a schedule 1 opening therefore
                                ' returns True, or hands off to schedule 2 if the closing has also
                                ' passed.
                                If IsDBNull(Rs_Hora("mie_ap1").Value) OrElse Format(DateTime.Parse(Rs_Hora("mie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or apertura < actual Or cierre < actual Then
                                    If Rs_Hora("activo2").Value.ToString = "True" Then
                                        If cierre < actual Then
                                            Exit Try
                                        End If
                                    End If

                                    pasada_apert = True
                                    Exit Function

                                End If
                            Catch ex As Exception
                                Err.Clear()
                                Call errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_apert - activo 1 - dia 3 - " & cuenta_m9 & " num_part: " & num_part_m9)
                            End Try
                        End If

                        'Jueves
                        If Dia_num = 4 Then
                            ' Thursday uses jue_ap1, jue_ci1 and ret_ape_jue.
                            Try
                                If Not IsDBNull(Rs_Hora("jue_ap1").Value) AndAlso Format(DateTime.Parse(Rs_Hora("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    apertura = Format(DateTime.Parse(Rs_Hora("jue_ap1").Value.ToString), "HH:mm:ss")


                                    'agrega tiempo de descanso o retardo de apertura para jueves
                                    If Not IsDBNull(Rs_Hora("ret_ape_jue").Value) And Rs_Hora("ret_ape_jue").Value.ToString <> "" AndAlso Format(DateTime.Parse(Rs_Hora("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        apertura = Format(DateTime.Parse(SumarHoras(Rs_Hora("jue_ap1").Value.ToString, Rs_Hora("ret_ape_jue").Value.ToString)), "HH:mm:ss")

                                    End If

                                End If
                                If Not IsDBNull(Rs_Hora("jue_ci1").Value) AndAlso Format(DateTime.Parse(Rs_Hora("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    cierre = Format(DateTime.Parse(Rs_Hora("jue_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' An opening stored as 00:00:00 is treated like a null opening, so
                                ' midnight is read as "no Thursday opening" rather than as a real
                                ' time.
                                If IsDBNull(Rs_Hora("jue_ap1").Value) OrElse Format(DateTime.Parse(Rs_Hora("jue_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or apertura < actual Or cierre < actual Then
                                    If Rs_Hora("activo2").Value.ToString = "True" Then
                                        If cierre < actual Then
                                            Exit Try
                                        End If
                                    End If

                                    pasada_apert = True
                                    Exit Function

                                End If
                            Catch ex As Exception
                                Err.Clear()
                                Call errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_apert - activo 1 - dia 4 - " & cuenta_m9 & " num_part: " & num_part_m9)
                            End Try
                        End If

                        'Viernes
                        If Dia_num = 5 Then
                            ' Friday uses the vie_ columns.
                            Try
                                If Not IsDBNull(Rs_Hora("vie_ap1").Value) AndAlso Format(DateTime.Parse(Rs_Hora("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    apertura = Format(DateTime.Parse(Rs_Hora("vie_ap1").Value.ToString), "HH:mm:ss")


                                    'agrega tiempo de descanso o retardo de apertura para viernes
                                    If Not IsDBNull(Rs_Hora("ret_ape_vie").Value) And Rs_Hora("ret_ape_vie").Value.ToString <> "" AndAlso Format(DateTime.Parse(Rs_Hora("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        apertura = Format(DateTime.Parse(SumarHoras(Rs_Hora("vie_ap1").Value.ToString, Rs_Hora("ret_ape_vie").Value.ToString)), "HH:mm:ss")

                                    End If

                                End If
                                If Not IsDBNull(Rs_Hora("vie_ci1").Value) AndAlso Format(DateTime.Parse(Rs_Hora("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    cierre = Format(DateTime.Parse(Rs_Hora("vie_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' Example of a window that crosses midnight, with opening 22:00
                                ' and closing 06:00. At 23:00 apertura < actual holds and the
                                ' result is True. At 05:00 neither comparison holds, so the block
                                ' falls through.
                                If IsDBNull(Rs_Hora("vie_ap1").Value) OrElse Format(DateTime.Parse(Rs_Hora("vie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or apertura < actual Or cierre < actual Then
                                    If Rs_Hora("activo2").Value.ToString = "True" Then
                                        If cierre < actual Then
                                            Exit Try
                                        End If
                                    End If

                                    pasada_apert = True
                                    Exit Function

                                End If
                            Catch ex As Exception
                                Err.Clear()
                                Call errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_apert - activo 1 - dia 5 - " & cuenta_m9 & " num_part: " & num_part_m9)
                            End Try
                        End If

                        'Sábado
                        If Dia_num = 6 Then
                            ' Saturday uses the sab_ columns.
                            Try
                                If Not IsDBNull(Rs_Hora("sab_ap1").Value) AndAlso Format(DateTime.Parse(Rs_Hora("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    apertura = Format(DateTime.Parse(Rs_Hora("sab_ap1").Value.ToString), "HH:mm:ss")


                                    'agrega tiempo de descanso o retardo de apertura para sábado
                                    If Not IsDBNull(Rs_Hora("ret_ape_sab").Value) And Rs_Hora("ret_ape_sab").Value.ToString <> "" AndAlso Format(DateTime.Parse(Rs_Hora("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        apertura = Format(DateTime.Parse(SumarHoras(Rs_Hora("sab_ap1").Value.ToString, Rs_Hora("ret_ape_sab").Value.ToString)), "HH:mm:ss")

                                    End If

                                End If
                                If Not IsDBNull(Rs_Hora("sab_ci1").Value) AndAlso Format(DateTime.Parse(Rs_Hora("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    cierre = Format(DateTime.Parse(Rs_Hora("sab_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' With a delay set, the test compares against the delayed opening.
                                ' With a 10:00 opening, a delay that SumarHoras turns into 10:30
                                ' and a later closing, the block still falls through at 10:15.
                                If IsDBNull(Rs_Hora("sab_ap1").Value) OrElse Format(DateTime.Parse(Rs_Hora("sab_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or apertura < actual Or cierre < actual Then
                                    If Rs_Hora("activo2").Value.ToString = "True" Then
                                        If cierre < actual Then
                                            Exit Try
                                        End If
                                    End If

                                    pasada_apert = True
                                    Exit Function

                                End If
                            Catch ex As Exception
                                Err.Clear()
                                Call errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_apert - activo 1 - dia 6 - " & cuenta_m9 & " num_part: " & num_part_m9)
                            End Try
                        End If

                        'Domingo
                        If Dia_num = 7 Then
                            ' Sunday is day 7 because the week is counted from Monday.
                            Try
                                If Not IsDBNull(Rs_Hora("dom_ap1").Value) AndAlso Format(DateTime.Parse(Rs_Hora("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    apertura = Format(DateTime.Parse(Rs_Hora("dom_ap1").Value.ToString), "HH:mm:ss")


                                    'agrega tiempo de descanso o retardo de apertura para domingo
                                    If Not IsDBNull(Rs_Hora("ret_ape_dom").Value) And Rs_Hora("ret_ape_dom").Value.ToString <> "" AndAlso Format(DateTime.Parse(Rs_Hora("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        apertura = Format(DateTime.Parse(SumarHoras(Rs_Hora("dom_ap1").Value.ToString, Rs_Hora("ret_ape_dom").Value.ToString)), "HH:mm:ss")

                                    End If

                                End If
                                If Not IsDBNull(Rs_Hora("dom_ci1").Value) AndAlso Format(DateTime.Parse(Rs_Hora("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    cierre = Format(DateTime.Parse(Rs_Hora("dom_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' If dom_ci1 is null or midnight, cierre is still the default
                                ' midnight, because schedule 1 is the first block to run. Then
                                ' cierre < actual holds for any time after 00:00:00, and the block
                                ' returns True, or hands off when activo2 is true.
                                If IsDBNull(Rs_Hora("dom_ap1").Value) OrElse Format(DateTime.Parse(Rs_Hora("dom_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or apertura < actual Or cierre < actual Then
                                    If Rs_Hora("activo2").Value.ToString = "True" Then
                                        If cierre < actual Then
                                            Exit Try
                                        End If
                                    End If

                                    pasada_apert = True
                                    Exit Function

                                End If
                            Catch ex As Exception
                                Err.Clear()
                                Call errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_apert - activo 1 - dia 7 - " & cuenta_m9 & " num_part: " & num_part_m9)
                            End Try
                        End If

                    End If
                End If

                ''''''''''''''''''''''''''''''''''''
                'Inicio Horario 2
                ''''''''''''''''''''''''''''''''''''
                If IsDBNull(Rs_Hora("activo2").Value) = False Then
                    ' Schedule 2 is reached when schedule 1 is inactive, did not trigger, handed
                    ' off through Exit Try, or threw inside its day block. Its blocks return True
                    ' on the same conditions, with no further hand-off.
                    If Rs_Hora("activo2").Value.ToString = "True" Then

                        'Lunes
                        If Dia_num = 1 Then
                            Try
                                ' Schedule 2 has its own opening and closing columns but reuses
                                ' the same per-day delay column as schedule 1.
                                If Not IsDBNull(Rs_Hora("lun_ap2").Value) AndAlso Format(DateTime.Parse(Rs_Hora("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    apertura = Format(DateTime.Parse(Rs_Hora("lun_ap2").Value.ToString), "HH:mm:ss")


                                    'agrega tiempo de descanso o retardo de apertura para lunes
                                    If Not IsDBNull(Rs_Hora("ret_ape_lun").Value) And Rs_Hora("ret_ape_lun").Value.ToString <> "" AndAlso Format(DateTime.Parse(Rs_Hora("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        apertura = Format(DateTime.Parse(SumarHoras(Rs_Hora("lun_ap2").Value.ToString, Rs_Hora("ret_ape_lun").Value.ToString)), "HH:mm:ss")

                                    End If

                                End If
                                ' If lun_ci2 is null or midnight, cierre keeps the value left by
                                ' schedule 1, or the default midnight when schedule 1 did not set
                                ' one.
                                If Not IsDBNull(Rs_Hora("lun_ci2").Value) AndAlso Format(DateTime.Parse(Rs_Hora("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    cierre = Format(DateTime.Parse(Rs_Hora("lun_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                ' Example: schedule 1 closed at 14:00 and handed off at 15:00.
                                ' With lun_ap2 at 16:00 and lun_ci2 at 20:00, this block falls
                                ' through at 15:00 and the call returns False. At 16:30 apertura <
                                ' actual holds and the call returns True.
                                If IsDBNull(Rs_Hora("lun_ap2").Value) OrElse Format(DateTime.Parse(Rs_Hora("lun_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or apertura < actual Or cierre < actual Then

                                    pasada_apert = True
                                    Exit Function

                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' Tagged as activo 2 so schedule 2 failures are told apart from
                                ' schedule 1 failures in the log.
                                Call errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_apert - activo 2 - dia 1 - " & cuenta_m9 & " num_part: " & num_part_m9)
                            End Try
                        End If

                        'Martes
                        If Dia_num = 2 Then
                            Try
                                ' Tuesday's schedule 2 reads mar_ap2 and mar_ci2, with ret_ape_mar
                                ' as the delay.
                                If Not IsDBNull(Rs_Hora("mar_ap2").Value) AndAlso Format(DateTime.Parse(Rs_Hora("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    apertura = Format(DateTime.Parse(Rs_Hora("mar_ap2").Value.ToString), "HH:mm:ss")


                                    'agrega tiempo de descanso o retardo de apertura para martes
                                    If Not IsDBNull(Rs_Hora("ret_ape_mar").Value) And Rs_Hora("ret_ape_mar").Value.ToString <> "" AndAlso Format(DateTime.Parse(Rs_Hora("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        apertura = Format(DateTime.Parse(SumarHoras(Rs_Hora("mar_ap2").Value.ToString, Rs_Hora("ret_ape_mar").Value.ToString)), "HH:mm:ss")

                                    End If

                                End If
                                If Not IsDBNull(Rs_Hora("mar_ci2").Value) AndAlso Format(DateTime.Parse(Rs_Hora("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    cierre = Format(DateTime.Parse(Rs_Hora("mar_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                ' Unlike schedule 1, there is no activo2 check here: once any test
                                ' holds, the call returns True.
                                If IsDBNull(Rs_Hora("mar_ap2").Value) OrElse Format(DateTime.Parse(Rs_Hora("mar_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or apertura < actual Or cierre < actual Then

                                    pasada_apert = True
                                    Exit Function

                                End If
                            Catch ex As Exception
                                Err.Clear()
                                Call errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_apert - activo 2 - dia 2 - " & cuenta_m9 & " num_part: " & num_part_m9)
                            End Try
                        End If

                        'Miércoles
                        If Dia_num = 3 Then
                            Try
                                ' Wednesday's schedule 2 reads mie_ap2 and mie_ci2, with
                                ' ret_ape_mie as the delay.
                                If Not IsDBNull(Rs_Hora("mie_ap2").Value) AndAlso Format(DateTime.Parse(Rs_Hora("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    apertura = Format(DateTime.Parse(Rs_Hora("mie_ap2").Value.ToString), "HH:mm:ss")


                                    'agrega tiempo de descanso o retardo de apertura para miércoles
                                    If Not IsDBNull(Rs_Hora("ret_ape_mie").Value) And Rs_Hora("ret_ape_mie").Value.ToString <> "" AndAlso Format(DateTime.Parse(Rs_Hora("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        apertura = Format(DateTime.Parse(SumarHoras(Rs_Hora("mie_ap2").Value.ToString, Rs_Hora("ret_ape_mie").Value.ToString)), "HH:mm:ss")

                                    End If

                                End If
                                If Not IsDBNull(Rs_Hora("mie_ci2").Value) AndAlso Format(DateTime.Parse(Rs_Hora("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    cierre = Format(DateTime.Parse(Rs_Hora("mie_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                ' A null or midnight mie_ap2 returns True immediately, even if
                                ' schedule 1 set a later opening in apertura.
                                If IsDBNull(Rs_Hora("mie_ap2").Value) OrElse Format(DateTime.Parse(Rs_Hora("mie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or apertura < actual Or cierre < actual Then

                                    pasada_apert = True
                                    Exit Function

                                End If
                            Catch ex As Exception
                                Err.Clear()
                                Call errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_apert - activo 2 - dia 3 - " & cuenta_m9 & " num_part: " & num_part_m9)
                            End Try
                        End If

                        'Jueves
                        If Dia_num = 4 Then
                            Try
                                ' Thursday's schedule 2 reads jue_ap2 and jue_ci2, with
                                ' ret_ape_jue as the delay.
                                If Not IsDBNull(Rs_Hora("jue_ap2").Value) AndAlso Format(DateTime.Parse(Rs_Hora("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    apertura = Format(DateTime.Parse(Rs_Hora("jue_ap2").Value.ToString), "HH:mm:ss")


                                    'agrega tiempo de descanso o retardo de apertura para jueves
                                    If Not IsDBNull(Rs_Hora("ret_ape_jue").Value) And Rs_Hora("ret_ape_jue").Value.ToString <> "" AndAlso Format(DateTime.Parse(Rs_Hora("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        apertura = Format(DateTime.Parse(SumarHoras(Rs_Hora("jue_ap2").Value.ToString, Rs_Hora("ret_ape_jue").Value.ToString)), "HH:mm:ss")

                                    End If

                                End If
                                If Not IsDBNull(Rs_Hora("jue_ci2").Value) AndAlso Format(DateTime.Parse(Rs_Hora("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    cierre = Format(DateTime.Parse(Rs_Hora("jue_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                ' If jue_ci2 was skipped, the comparison uses the schedule 1
                                ' closing still held in cierre. With a schedule 1 closing of 13:00
                                ' and a current time of 13:30, this returns True whatever jue_ap2
                                ' holds.
                                If IsDBNull(Rs_Hora("jue_ap2").Value) OrElse Format(DateTime.Parse(Rs_Hora("jue_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or apertura < actual Or cierre < actual Then

                                    pasada_apert = True
                                    Exit Function

                                End If
                            Catch ex As Exception
                                Err.Clear()
                                Call errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_apert - activo 2 - dia 4 - " & cuenta_m9 & " num_part: " & num_part_m9)
                            End Try
                        End If

                        'Viernes
                        If Dia_num = 5 Then
                            Try
                                ' Friday's schedule 2 reads vie_ap2 and vie_ci2, with ret_ape_vie
                                ' as the delay.
                                If Not IsDBNull(Rs_Hora("vie_ap2").Value) AndAlso Format(DateTime.Parse(Rs_Hora("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    apertura = Format(DateTime.Parse(Rs_Hora("vie_ap2").Value.ToString), "HH:mm:ss")


                                    'agrega tiempo de descanso o retardo de apertura para viernes
                                    If Not IsDBNull(Rs_Hora("ret_ape_vie").Value) And Rs_Hora("ret_ape_vie").Value.ToString <> "" AndAlso Format(DateTime.Parse(Rs_Hora("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        apertura = Format(DateTime.Parse(SumarHoras(Rs_Hora("vie_ap2").Value.ToString, Rs_Hora("ret_ape_vie").Value.ToString)), "HH:mm:ss")

                                    End If

                                End If
                                If Not IsDBNull(Rs_Hora("vie_ci2").Value) AndAlso Format(DateTime.Parse(Rs_Hora("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    cierre = Format(DateTime.Parse(Rs_Hora("vie_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                ' If vie_ap2 is set but later than now and vie_ci2 is later than
                                ' now, the block falls through and the call ends with False.
                                If IsDBNull(Rs_Hora("vie_ap2").Value) OrElse Format(DateTime.Parse(Rs_Hora("vie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or apertura < actual Or cierre < actual Then

                                    pasada_apert = True
                                    Exit Function

                                End If
                            Catch ex As Exception
                                Err.Clear()
                                Call errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_apert - activo 2 - dia 5 - " & cuenta_m9 & " num_part: " & num_part_m9)
                            End Try
                        End If

                        'Sábado
                        If Dia_num = 6 Then
                            Try
                                ' Saturday's schedule 2 reads sab_ap2 and sab_ci2, with
                                ' ret_ape_sab as the delay.
                                If Not IsDBNull(Rs_Hora("sab_ap2").Value) AndAlso Format(DateTime.Parse(Rs_Hora("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    apertura = Format(DateTime.Parse(Rs_Hora("sab_ap2").Value.ToString), "HH:mm:ss")


                                    'agrega tiempo de descanso o retardo de apertura para sabado
                                    If Not IsDBNull(Rs_Hora("ret_ape_sab").Value) And Rs_Hora("ret_ape_sab").Value.ToString <> "" AndAlso Format(DateTime.Parse(Rs_Hora("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        apertura = Format(DateTime.Parse(SumarHoras(Rs_Hora("sab_ap2").Value.ToString, Rs_Hora("ret_ape_sab").Value.ToString)), "HH:mm:ss")

                                    End If

                                End If
                                If Not IsDBNull(Rs_Hora("sab_ci2").Value) AndAlso Format(DateTime.Parse(Rs_Hora("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    cierre = Format(DateTime.Parse(Rs_Hora("sab_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                ' As in every schedule 2 block, the condition alone decides
                                ' between returning True and falling through to the final False.
                                If IsDBNull(Rs_Hora("sab_ap2").Value) OrElse Format(DateTime.Parse(Rs_Hora("sab_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or apertura < actual Or cierre < actual Then

                                    pasada_apert = True
                                    Exit Function

                                End If
                            Catch ex As Exception
                                Err.Clear()
                                Call errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_apert - activo 2 - dia 6 - " & cuenta_m9 & " num_part: " & num_part_m9)
                            End Try
                        End If

                        'Domingo
                        If Dia_num = 7 Then
                            Try
                                ' Sunday's schedule 2 reads dom_ap2 and dom_ci2, with ret_ape_dom
                                ' as the delay.
                                If Not IsDBNull(Rs_Hora("dom_ap2").Value) AndAlso Format(DateTime.Parse(Rs_Hora("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    apertura = Format(DateTime.Parse(Rs_Hora("dom_ap2").Value.ToString), "HH:mm:ss")


                                    'agrega tiempo de descanso o retardo de apertura para domingo
                                    If Not IsDBNull(Rs_Hora("ret_ape_dom").Value) And Rs_Hora("ret_ape_dom").Value.ToString <> "" AndAlso Format(DateTime.Parse(Rs_Hora("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        apertura = Format(DateTime.Parse(SumarHoras(Rs_Hora("dom_ap2").Value.ToString, Rs_Hora("ret_ape_dom").Value.ToString)), "HH:mm:ss")

                                    End If

                                End If
                                If Not IsDBNull(Rs_Hora("dom_ci2").Value) AndAlso Format(DateTime.Parse(Rs_Hora("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    cierre = Format(DateTime.Parse(Rs_Hora("dom_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                ' This is the last block checked on a Sunday. If it does not
                                ' trigger, control goes straight to closing the recordset.
                                If IsDBNull(Rs_Hora("dom_ap2").Value) OrElse Format(DateTime.Parse(Rs_Hora("dom_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or apertura < actual Or cierre < actual Then

                                    pasada_apert = True
                                    Exit Function

                                End If
                            Catch ex As Exception
                                Err.Clear()
                                Call errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_apert - activo 2 - dia 7 - " & cuenta_m9 & " num_part: " & num_part_m9)
                            End Try
                        End If
                    End If
                End If

            End If

            ' Close on the normal path. The State check in Finally then sees a closed recordset
            ' and does nothing more.
            Rs_Hora.Close()

            ' Reached only when no block returned True.
            pasada_apert = False

        Catch ex As Exception
            ' Failures outside the day blocks, such as the connection, the query, reading the
            ' activo flags or Close, land here and leave the result False.
            Err.Clear()

            If Not Rs_Hora Is Nothing Then
                If Rs_Hora.State > 0 Then
                    Rs_Hora.Filter = ""
                    Rs_Hora.Close()
                End If
                ' Setting the variable to Nothing makes the Finally check skip it, so the
                ' recordset is not closed twice.
                Rs_Hora = Nothing
            End If
            ' Unlike the per-block entries, this log entry carries no account or num_part.
            Call errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_apert")
        Finally
            ' Runs on every exit, including the Exit Function returns from the day blocks, which
            ' would otherwise leave the recordset open. The State check avoids closing a recordset
            ' that is already closed.
            If Not Rs_Hora Is Nothing AndAlso Rs_Hora.State > 0 Then Rs_Hora.Close()
        End Try

    End Function

End Module
