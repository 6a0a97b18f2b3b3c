Imports System.Data.OleDb
Imports ADODB
Imports System.Net.Sockets
Imports System.Data.SqlClient

Partial Module Module2_4
    ''' <summary>
    ''' Decides, for one account and partition, whether the current local time counts as outside the
    ''' opening schedule stored in horario for today's weekday. It returns True only by jumping to
    ''' fin right after a slot check flags the time. Every path that reaches the end of the outer
    ''' Try resets the result to False, so a missing row, disabled slots, unflagged slots and errors
    ''' all yield False. Slot 1 is tested first, and slot 2 only when activo2 reads "True".
    ''' </summary>
    Private Function pasada_apert(ByVal cuenta_m4 As String, ByVal num_part_m4 As String) As Boolean

        ' ADODB recordset opened on the connection dbs with a read-only cursor; only the first row
        ' it returns is ever consulted.
        Dim rst_m4 As New Recordset
        ' Weekday number, 1 for Monday through 7 for Sunday. It picks which day-prefixed columns
        ' (lun_, mar_, mie_, jue_, vie_, sab_, dom_) are read, so at most one day block per slot
        ' runs.
        Dim dia As Integer
        ' Time-of-day values for the slot being tested. Until assigned they hold the default Date,
        ' midnight of 1/1/0001. Slot 2 reuses them, so a slot-2 column that is null or 00:00:00
        ' leaves the slot-1 value in place.
        Dim apert1 As DateTime
        Dim cierr1 As DateTime
        ' Current clock time, stored with the same 1/1/0001 date part as the schedule values so
        ' every comparison reduces to clock time only.
        Dim tiemp_act As DateTime
        ' Result flag; it is set to True only immediately before a GoTo fin, which keeps that True
        ' from being overwritten by the reset near the end of the outer Try.
        Dim fuera_h As Boolean
        fuera_h = False

        ' The outer Try guards the query and the reads of activo1 and activo2. Each day block has
        ' its own Try, so a bad column value for one day is logged without abandoning the rest of
        ' the check.
        Try

            'número del día de la semana actual
            dia = Weekday(Now, FirstDayOfWeek.Monday)

            'tiempo actual
            Dim dt As DateTime = Now
            ' Converting to UTC and back to local gives the local wall-clock time again; only its
            ' hour, minute and second are kept on the next line.
            dt = dt.ToUniversalTime()
            ' Example: at 14:05:33 on any date, Format yields "14:05:33" and CDate turns that
            ' time-only text into 14:05:33 on 1/1/0001. This matches how apert1 and cierr1 are
            ' built, so "<" compares times of day.
            tiemp_act = CDate(Format(dt.ToLocalTime(), "HH:mm:ss"))

            'horario de la cuenta y partición
            rst_m4.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m4, "'", "''") & "' and num_part = '" & Replace(num_part_m4, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            ' With no schedule row for the account and partition, both slots are skipped, the
            ' recordset is closed and the function returns False.
            If rst_m4.EOF = False Then

                ' A null activo1 skips slot 1 entirely; control still reaches cont1 so that slot 2
                ' can be evaluated.
                If IsDBNull(rst_m4.Fields("activo1").Value) = False Then

                    ' The flag is compared as text, so only a value whose ToString is exactly
                    ' "True" enables slot 1.
                    If rst_m4.Fields("activo1").Value.ToString = "True" Then

                        'LUNES
                        If dia = 1 Then

                            ' An exception inside this block is logged and control falls through
                            ' to cont1, so slot 2 is still checked for Monday.
                            Try

                                ' A stored opening of 00:00:00 counts as no opening. Comparing
                                ' formatted HH:mm:ss strings ignores any date part the column may
                                ' carry.
                                If IsDBNull(rst_m4.Fields("lun_ap1").Value) = False AndAlso Format(DateTime.Parse(rst_m4.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    ' Slot-1 opening for Monday, cut to time of day so it shares
                                    ' tiemp_act's 1/1/0001 date part.
                                    apert1 = CDate(Format(DateTime.Parse(rst_m4.Fields("lun_ap1").Value.ToString), "HH:mm:ss"))

                                    'si hay definido un retraso para la apertura
                                    If IsDBNull(rst_m4.Fields("ret_ape_lun").Value) = False And rst_m4.Fields("ret_ape_lun").Value.ToString <> "" AndAlso Format(DateTime.Parse(rst_m4.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        ' When the day has a delay that is neither empty nor
                                        ' 00:00:00, apert1 is rebuilt from SumarHoras, which is
                                        ' given the opening and delay texts. Its string result is
                                        ' parsed and cut to time of day, replacing the plain
                                        ' opening set just above.
                                        apert1 = CDate(Format(DateTime.Parse(SumarHoras(rst_m4.Fields("lun_ap1").Value.ToString, rst_m4.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss"))

                                    End If

                                End If

                                ' If the closing column is null or 00:00:00, cierr1 keeps its
                                ' midnight default, which makes cierr1 < tiemp_act true at any
                                ' time after 00:00:00.
                                If IsDBNull(rst_m4.Fields("lun_ci1").Value) = False AndAlso Format(DateTime.Parse(rst_m4.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    cierr1 = CDate(Format(DateTime.Parse(rst_m4.Fields("lun_ci1").Value.ToString), "HH:mm:ss"))

                                End If

                                'si la partición es de apertura y cierre por horario
                                If IsDBNull(rst_m4.Fields("lun_ap1").Value) = True OrElse Format(DateTime.Parse(rst_m4.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or apert1 < tiemp_act Or cierr1 < tiemp_act Then
                                    ' A slot is flagged when it has no usable opening, when the
                                    ' opening is already earlier than now, or when the closing is
                                    ' already earlier than now. Only the closing case can defer to
                                    ' slot 2. Example: slot 1 08:00–12:00, slot 2 active, now
                                    ' 15:00. Both 08:00 and 12:00 are earlier than 15:00, so
                                    ' control goes to cont1 instead of returning True.
                                    If rst_m4.Fields("activo2").Value.ToString = "True" AndAlso cierr1 < tiemp_act Then
                                        ' Leaves the Try and skips the remaining day blocks; slot
                                        ' 2 then decides the result.
                                        GoTo cont1
                                    End If
                                    ' Example: slot 1 08:00–20:00, now 10:00. apert1 08:00 < 10:00
                                    ' triggers the flag, and cierr1 20:00 is not earlier than
                                    ' 10:00, so the deferral above fails and True is returned.
                                    fuera_h = True
                                    ' The jump lands on fin, past the line near the end of the
                                    ' outer Try that resets fuera_h to False, so this True is what
                                    ' the caller receives.
                                    GoTo fin
                                End If

                            Catch ex As Exception
                                ' Resets the Visual Basic Err object; the text written to the log
                                ' comes from ex.
                                Err.Clear()
                                ' The context names slot 1 and day 1 along with the account and
                                ' partition, so failures here can be told apart from the other
                                ' thirteen slot-and-day blocks.
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_apert - activo 1 - dia 1 - " & cuenta_m4 & " num_part: " & num_part_m4)
                            End Try


                        End If

                        'MARTES
                        If dia = 2 Then
                            ' Tuesday applies the Monday rules to mar_ap1, mar_ci1 and the delay
                            ' ret_ape_mar.
                            Try
                                ' The opening has to be non-null and not 00:00:00 before apert1 is
                                ' assigned; otherwise apert1 stays at midnight of 1/1/0001.
                                If IsDBNull(rst_m4.Fields("mar_ap1").Value) = False AndAlso Format(DateTime.Parse(rst_m4.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    apert1 = CDate(Format(DateTime.Parse(rst_m4.Fields("mar_ap1").Value.ToString), "HH:mm:ss"))

                                    'si hay definido un retraso para la apertura
                                    If IsDBNull(rst_m4.Fields("ret_ape_mar").Value) = False And rst_m4.Fields("ret_ape_mar").Value.ToString <> "" AndAlso Format(DateTime.Parse(rst_m4.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        ' Example of the effect: if the delayed opening comes out
                                        ' at 09:30 and now is 09:10, apert1 < tiemp_act is false,
                                        ' so the opening test does not flag the current time.
                                        apert1 = CDate(Format(DateTime.Parse(SumarHoras(rst_m4.Fields("mar_ap1").Value.ToString, rst_m4.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss"))

                                    End If
                                End If

                                ' Tuesday slot-1 closing; an unset value leaves cierr1 at
                                ' midnight.
                                If IsDBNull(rst_m4.Fields("mar_ci1").Value) = False AndAlso Format(DateTime.Parse(rst_m4.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    cierr1 = CDate(Format(DateTime.Parse(rst_m4.Fields("mar_ci1").Value.ToString), "HH:mm:ss"))

                                End If

                                'si la partición es de apertura y cierre por horario
                                If IsDBNull(rst_m4.Fields("mar_ap1").Value) = True OrElse Format(DateTime.Parse(rst_m4.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or apert1 < tiemp_act Or cierr1 < tiemp_act Then
                                    ' When activo2 is not "True", a passed closing time is flagged
                                    ' here rather than deferred. This includes a null activo2,
                                    ' whose ToString is empty.
                                    If rst_m4.Fields("activo2").Value.ToString = "True" AndAlso cierr1 < tiemp_act Then
                                        GoTo cont1
                                    End If
                                    fuera_h = True
                                    ' Example: Tuesday slot 1 07:00–13:00, slot 2 off, now 13:30.
                                    ' cierr1 13:00 < 13:30 holds, so True is returned.
                                    GoTo fin
                                End If

                            Catch ex As Exception
                                Err.Clear()
                                ' After this is logged, control continues to cont1 with apert1 and
                                ' cierr1 holding whatever was assigned before the failure.
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_apert - activo 1 - dia 2 - " & cuenta_m4 & " num_part: " & num_part_m4)
                            End Try
                        End If

                        'MIERCOLES
                        If dia = 3 Then
                            ' Wednesday applies the same rules to mie_ap1, mie_ci1 and
                            ' ret_ape_mie.
                            Try
                                If IsDBNull(rst_m4.Fields("mie_ap1").Value) = False AndAlso Format(DateTime.Parse(rst_m4.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    apert1 = CDate(Format(DateTime.Parse(rst_m4.Fields("mie_ap1").Value.ToString), "HH:mm:ss"))

                                    'si hay definido un retraso para la apertura
                                    If IsDBNull(rst_m4.Fields("ret_ape_mie").Value) = False And rst_m4.Fields("ret_ape_mie").Value.ToString <> "" AndAlso Format(DateTime.Parse(rst_m4.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        apert1 = CDate(Format(DateTime.Parse(SumarHoras(rst_m4.Fields("mie_ap1").Value.ToString, rst_m4.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss"))

                                    End If
                                End If

                                If IsDBNull(rst_m4.Fields("mie_ci1").Value) = False AndAlso Format(DateTime.Parse(rst_m4.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    cierr1 = CDate(Format(DateTime.Parse(rst_m4.Fields("mie_ci1").Value.ToString), "HH:mm:ss"))

                                End If

                                'si la partición es de apertura y cierre por horario
                                If IsDBNull(rst_m4.Fields("mie_ap1").Value) = True OrElse Format(DateTime.Parse(rst_m4.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or apert1 < tiemp_act Or cierr1 < tiemp_act Then
                                    ' Example: Wednesday slot 1 06:00–10:00, now 05:45. Both times
                                    ' are later than now, so nothing is flagged. Control passes
                                    ' the remaining day blocks to cont1, where slot 2 is checked
                                    ' if it is active.
                                    If rst_m4.Fields("activo2").Value.ToString = "True" AndAlso cierr1 < tiemp_act Then
                                        GoTo cont1
                                    End If
                                    fuera_h = True
                                    GoTo fin
                                End If

                            Catch ex As Exception
                                Err.Clear()
                                ' Error context for slot 1 on Wednesday (dia 3).
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_apert - activo 1 - dia 3 - " & cuenta_m4 & " num_part: " & num_part_m4)
                            End Try
                        End If

                        'JUEVES
                        If dia = 4 Then
                            ' Thursday applies the same rules to jue_ap1, jue_ci1 and ret_ape_jue.
                            Try
                                If IsDBNull(rst_m4.Fields("jue_ap1").Value) = False AndAlso Format(DateTime.Parse(rst_m4.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    apert1 = CDate(Format(DateTime.Parse(rst_m4.Fields("jue_ap1").Value.ToString), "HH:mm:ss"))

                                    'si hay definido un retraso para la apertura
                                    If IsDBNull(rst_m4.Fields("ret_ape_jue").Value) = False And rst_m4.Fields("ret_ape_jue").Value.ToString <> "" AndAlso Format(DateTime.Parse(rst_m4.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        apert1 = CDate(Format(DateTime.Parse(SumarHoras(rst_m4.Fields("jue_ap1").Value.ToString, rst_m4.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss"))

                                    End If
                                End If

                                If IsDBNull(rst_m4.Fields("jue_ci1").Value) = False AndAlso Format(DateTime.Parse(rst_m4.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    cierr1 = CDate(Format(DateTime.Parse(rst_m4.Fields("jue_ci1").Value.ToString), "HH:mm:ss"))

                                End If

                                'si la partición es de apertura y cierre por horario
                                If IsDBNull(rst_m4.Fields("jue_ap1").Value) = True OrElse Format(DateTime.Parse(rst_m4.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or apert1 < tiemp_act Or cierr1 < tiemp_act Then
                                    ' If jue_ap1 is 00:00:00, the first test holds at any time of
                                    ' day. The result is True unless slot 2 is active and cierr1
                                    ' is earlier than now, in which case slot 2 decides.
                                    If rst_m4.Fields("activo2").Value.ToString = "True" AndAlso cierr1 < tiemp_act Then
                                        GoTo cont1
                                    End If
                                    fuera_h = True
                                    GoTo fin
                                End If

                            Catch ex As Exception
                                Err.Clear()
                                ' Error context for slot 1 on Thursday (dia 4).
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_apert - activo 1 - dia 4 - " & cuenta_m4 & " num_part: " & num_part_m4)
                            End Try
                        End If

                        'VIERNES
                        If dia = 5 Then
                            ' Friday applies the same rules to vie_ap1, vie_ci1 and ret_ape_vie.
                            Try
                                If IsDBNull(rst_m4.Fields("vie_ap1").Value) = False AndAlso Format(DateTime.Parse(rst_m4.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    apert1 = CDate(Format(DateTime.Parse(rst_m4.Fields("vie_ap1").Value.ToString), "HH:mm:ss"))

                                    'si hay definido un retraso para la apertura
                                    If IsDBNull(rst_m4.Fields("ret_ape_vie").Value) = False And rst_m4.Fields("ret_ape_vie").Value.ToString <> "" AndAlso Format(DateTime.Parse(rst_m4.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        apert1 = CDate(Format(DateTime.Parse(SumarHoras(rst_m4.Fields("vie_ap1").Value.ToString, rst_m4.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss"))

                                    End If
                                End If

                                If IsDBNull(rst_m4.Fields("vie_ci1").Value) = False AndAlso Format(DateTime.Parse(rst_m4.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    cierr1 = CDate(Format(DateTime.Parse(rst_m4.Fields("vie_ci1").Value.ToString), "HH:mm:ss"))

                                End If

                                'si la partición es de apertura y cierre por horario
                                If IsDBNull(rst_m4.Fields("vie_ap1").Value) = True OrElse Format(DateTime.Parse(rst_m4.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or apert1 < tiemp_act Or cierr1 < tiemp_act Then
                                    ' Example: Friday slot 1 09:00–18:00, slot 2 active, now
                                    ' 18:30. Both times are earlier than now and the closing has
                                    ' passed, so control moves to slot 2 rather than returning
                                    ' True.
                                    If rst_m4.Fields("activo2").Value.ToString = "True" AndAlso cierr1 < tiemp_act Then
                                        GoTo cont1
                                    End If
                                    fuera_h = True
                                    GoTo fin
                                End If

                            Catch ex As Exception
                                Err.Clear()
                                ' Error context for slot 1 on Friday (dia 5).
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_apert - activo 1 - dia 5 - " & cuenta_m4 & " num_part: " & num_part_m4)
                            End Try
                        End If

                        'SABADO
                        If dia = 6 Then
                            ' Saturday applies the same rules to sab_ap1, sab_ci1 and ret_ape_sab.
                            Try
                                If IsDBNull(rst_m4.Fields("sab_ap1").Value) = False AndAlso Format(DateTime.Parse(rst_m4.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    apert1 = CDate(Format(DateTime.Parse(rst_m4.Fields("sab_ap1").Value.ToString), "HH:mm:ss"))

                                    'si hay definido un retraso para la apertura
                                    If IsDBNull(rst_m4.Fields("ret_ape_sab").Value) = False And rst_m4.Fields("ret_ape_sab").Value.ToString <> "" AndAlso Format(DateTime.Parse(rst_m4.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        apert1 = CDate(Format(DateTime.Parse(SumarHoras(rst_m4.Fields("sab_ap1").Value.ToString, rst_m4.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss"))

                                    End If
                                End If

                                If IsDBNull(rst_m4.Fields("sab_ci1").Value) = False AndAlso Format(DateTime.Parse(rst_m4.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    cierr1 = CDate(Format(DateTime.Parse(rst_m4.Fields("sab_ci1").Value.ToString), "HH:mm:ss"))

                                End If

                                'si la partición es de apertura y cierre por horario
                                If IsDBNull(rst_m4.Fields("sab_ap1").Value) = True OrElse Format(DateTime.Parse(rst_m4.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or apert1 < tiemp_act Or cierr1 < tiemp_act Then
                                    ' Example: Saturday slot 1 10:00–14:00, slot 2 off, now 11:00.
                                    ' apert1 10:00 < 11:00 holds, the deferral needs activo2, and
                                    ' True is returned.
                                    If rst_m4.Fields("activo2").Value.ToString = "True" AndAlso cierr1 < tiemp_act Then
                                        GoTo cont1
                                    End If
                                    fuera_h = True
                                    GoTo fin
                                End If

                            Catch ex As Exception
                                Err.Clear()
                                ' Error context for slot 1 on Saturday (dia 6).
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_apert - activo 1 - dia 6 - " & cuenta_m4 & " num_part: " & num_part_m4)
                            End Try
                        End If

                        'DOMINGO
                        If dia = 7 Then
                            ' Sunday is dia 7 because Weekday counts from Monday here; it uses
                            ' dom_ap1, dom_ci1 and ret_ape_dom.
                            Try
                                If IsDBNull(rst_m4.Fields("dom_ap1").Value) = False AndAlso Format(DateTime.Parse(rst_m4.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    apert1 = CDate(Format(DateTime.Parse(rst_m4.Fields("dom_ap1").Value.ToString), "HH:mm:ss"))

                                    'si hay definido un retraso para la apertura
                                    If IsDBNull(rst_m4.Fields("ret_ape_dom").Value) = False And rst_m4.Fields("ret_ape_dom").Value.ToString <> "" AndAlso Format(DateTime.Parse(rst_m4.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        apert1 = CDate(Format(DateTime.Parse(SumarHoras(rst_m4.Fields("dom_ap1").Value.ToString, rst_m4.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss"))

                                    End If
                                End If

                                If IsDBNull(rst_m4.Fields("dom_ci1").Value) = False AndAlso Format(DateTime.Parse(rst_m4.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    cierr1 = CDate(Format(DateTime.Parse(rst_m4.Fields("dom_ci1").Value.ToString), "HH:mm:ss"))

                                End If

                                'si la partición es de apertura y cierre por horario
                                If IsDBNull(rst_m4.Fields("dom_ap1").Value) = True OrElse Format(DateTime.Parse(rst_m4.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or apert1 < tiemp_act Or cierr1 < tiemp_act Then
                                    ' Same deferral rule as the other days; Sunday slot 1 with no
                                    ' closing set leaves cierr1 at midnight, so after 00:00:00 an
                                    ' active slot 2 always takes over.
                                    If rst_m4.Fields("activo2").Value.ToString = "True" AndAlso cierr1 < tiemp_act Then
                                        GoTo cont1
                                    End If
                                    fuera_h = True
                                    GoTo fin
                                End If

                            Catch ex As Exception
                                Err.Clear()
                                ' Error context for slot 1 on Sunday (dia 7).
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_apert - activo 1 - dia 7 - " & cuenta_m4 & " num_part: " & num_part_m4)
                            End Try
                        End If

                    End If


                End If

' cont1 is reached either by the closing-time jump from slot 1 or by falling through when slot 1
' was disabled, not flagged, or failed.
cont1:


                ' A null activo2 skips all slot-2 blocks, and the function ends returning False.
                If IsDBNull(rst_m4.Fields("activo2").Value) = False Then

                    ' Same text comparison as for activo1: only "True" enables slot 2.
                    If rst_m4.Fields("activo2").Value.ToString = "True" Then

                        'LUNES
                        If dia = 1 Then

                            ' Monday slot 2 reads lun_ap2 and lun_ci2, and shares the day's delay
                            ' ret_ape_lun with slot 1.
                            Try

                                If IsDBNull(rst_m4.Fields("lun_ap2").Value) = False AndAlso Format(DateTime.Parse(rst_m4.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    ' Overwrites the slot-1 opening only when lun_ap2 is set and
                                    ' not 00:00:00.
                                    apert1 = CDate(Format(DateTime.Parse(rst_m4.Fields("lun_ap2").Value.ToString), "HH:mm:ss"))

                                    'si hay definido un retraso para la apertura
                                    If IsDBNull(rst_m4.Fields("ret_ape_lun").Value) = False And rst_m4.Fields("ret_ape_lun").Value.ToString <> "" AndAlso Format(DateTime.Parse(rst_m4.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        ' The delay is applied the same way as in slot 1, but to
                                        ' the slot-2 opening text.
                                        apert1 = CDate(Format(DateTime.Parse(SumarHoras(rst_m4.Fields("lun_ap2").Value.ToString, rst_m4.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss"))

                                    End If

                                End If

                                If IsDBNull(rst_m4.Fields("lun_ci2").Value) = False AndAlso Format(DateTime.Parse(rst_m4.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    ' If lun_ci2 is unset, cierr1 still holds slot 1's closing or
                                    ' the midnight default.
                                    cierr1 = CDate(Format(DateTime.Parse(rst_m4.Fields("lun_ci2").Value.ToString), "HH:mm:ss"))

                                End If

                                'si la partición es de apertura y cierre por horario
                                If IsDBNull(rst_m4.Fields("lun_ap2").Value) = True OrElse Format(DateTime.Parse(rst_m4.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or apert1 < tiemp_act Or cierr1 < tiemp_act Then
                                    ' Slot 2 has no later slot to defer to, so any matching
                                    ' condition returns True. Continuing the first example: slot 2
                                    ' 16:00–20:00, now 15:00. Both times are later, nothing is
                                    ' flagged, and the result is False.
                                    fuera_h = True
                                    GoTo fin
                                End If

                            Catch ex As Exception
                                Err.Clear()
                                ' After a slot-2 failure, nothing else is checked and the function
                                ' returns False.
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_apert - activo 2 - dia 1 - " & cuenta_m4 & " num_part: " & num_part_m4)
                            End Try


                        End If

                        'MARTES
                        If dia = 2 Then
                            ' Tuesday slot 2 reads mar_ap2 and mar_ci2 with ret_ape_mar.
                            Try
                                If IsDBNull(rst_m4.Fields("mar_ap2").Value) = False AndAlso Format(DateTime.Parse(rst_m4.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    apert1 = CDate(Format(DateTime.Parse(rst_m4.Fields("mar_ap2").Value.ToString), "HH:mm:ss"))

                                    'si hay definido un retraso para la apertura
                                    If IsDBNull(rst_m4.Fields("ret_ape_mar").Value) = False And rst_m4.Fields("ret_ape_mar").Value.ToString <> "" AndAlso Format(DateTime.Parse(rst_m4.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        apert1 = CDate(Format(DateTime.Parse(SumarHoras(rst_m4.Fields("mar_ap2").Value.ToString, rst_m4.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss"))

                                    End If
                                End If

                                If IsDBNull(rst_m4.Fields("mar_ci2").Value) = False AndAlso Format(DateTime.Parse(rst_m4.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    cierr1 = CDate(Format(DateTime.Parse(rst_m4.Fields("mar_ci2").Value.ToString), "HH:mm:ss"))

                                End If

                                'si la partición es de apertura y cierre por horario
                                If IsDBNull(rst_m4.Fields("mar_ap2").Value) = True OrElse Format(DateTime.Parse(rst_m4.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or apert1 < tiemp_act Or cierr1 < tiemp_act Then
                                    ' Example: Tuesday slot 2 15:00–19:00, now 19:05. cierr1 19:00
                                    ' < 19:05 holds, so True is returned.
                                    fuera_h = True
                                    GoTo fin
                                End If

                            Catch ex As Exception
                                Err.Clear()
                                ' Error context for slot 2 on Tuesday (dia 2).
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_apert - activo 2 - dia 2 - " & cuenta_m4 & " num_part: " & num_part_m4)
                            End Try
                        End If

                        'MIERCOLES
                        If dia = 3 Then
                            ' Wednesday slot 2 reads mie_ap2 and mie_ci2 with ret_ape_mie.
                            Try
                                If IsDBNull(rst_m4.Fields("mie_ap2").Value) = False AndAlso Format(DateTime.Parse(rst_m4.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    apert1 = CDate(Format(DateTime.Parse(rst_m4.Fields("mie_ap2").Value.ToString), "HH:mm:ss"))

                                    'si hay definido un retraso para la apertura
                                    If IsDBNull(rst_m4.Fields("ret_ape_mie").Value) = False And rst_m4.Fields("ret_ape_mie").Value.ToString <> "" AndAlso Format(DateTime.Parse(rst_m4.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        apert1 = CDate(Format(DateTime.Parse(SumarHoras(rst_m4.Fields("mie_ap2").Value.ToString, rst_m4.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss"))

                                    End If
                                End If

                                If IsDBNull(rst_m4.Fields("mie_ci2").Value) = False AndAlso Format(DateTime.Parse(rst_m4.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    cierr1 = CDate(Format(DateTime.Parse(rst_m4.Fields("mie_ci2").Value.ToString), "HH:mm:ss"))

                                End If

                                'si la partición es de apertura y cierre por horario
                                If IsDBNull(rst_m4.Fields("mie_ap2").Value) = True OrElse Format(DateTime.Parse(rst_m4.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or apert1 < tiemp_act Or cierr1 < tiemp_act Then
                                    ' Example: Wednesday slot 2 16:00–21:00, now 16:30. apert1
                                    ' 16:00 < 16:30 holds, so True is returned.
                                    fuera_h = True
                                    GoTo fin
                                End If

                            Catch ex As Exception
                                Err.Clear()
                                ' Error context for slot 2 on Wednesday (dia 3).
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_apert - activo 2 - dia 3 - " & cuenta_m4 & " num_part: " & num_part_m4)
                            End Try
                        End If

                        'JUEVES
                        If dia = 4 Then
                            ' Thursday slot 2 reads jue_ap2 and jue_ci2 with ret_ape_jue.
                            Try
                                If IsDBNull(rst_m4.Fields("jue_ap2").Value) = False AndAlso Format(DateTime.Parse(rst_m4.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    apert1 = CDate(Format(DateTime.Parse(rst_m4.Fields("jue_ap2").Value.ToString), "HH:mm:ss"))

                                    'si hay definido un retraso para la apertura
                                    If IsDBNull(rst_m4.Fields("ret_ape_jue").Value) = False And rst_m4.Fields("ret_ape_jue").Value.ToString <> "" AndAlso Format(DateTime.Parse(rst_m4.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        apert1 = CDate(Format(DateTime.Parse(SumarHoras(rst_m4.Fields("jue_ap2").Value.ToString, rst_m4.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss"))

                                    End If
                                End If

                                If IsDBNull(rst_m4.Fields("jue_ci2").Value) = False AndAlso Format(DateTime.Parse(rst_m4.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    cierr1 = CDate(Format(DateTime.Parse(rst_m4.Fields("jue_ci2").Value.ToString), "HH:mm:ss"))

                                End If

                                'si la partición es de apertura y cierre por horario
                                If IsDBNull(rst_m4.Fields("jue_ap2").Value) = True OrElse Format(DateTime.Parse(rst_m4.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or apert1 < tiemp_act Or cierr1 < tiemp_act Then
                                    ' A null or midnight jue_ap2 flags at once, even when apert1
                                    ' still carries a slot-1 opening.
                                    fuera_h = True
                                    GoTo fin
                                End If

                            Catch ex As Exception
                                Err.Clear()
                                ' Error context for slot 2 on Thursday (dia 4).
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_apert - activo 2 - dia 4 - " & cuenta_m4 & " num_part: " & num_part_m4)
                            End Try
                        End If

                        'VIERNES
                        If dia = 5 Then
                            ' Friday slot 2 reads vie_ap2 and vie_ci2 with ret_ape_vie.
                            Try
                                If IsDBNull(rst_m4.Fields("vie_ap2").Value) = False AndAlso Format(DateTime.Parse(rst_m4.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    apert1 = CDate(Format(DateTime.Parse(rst_m4.Fields("vie_ap2").Value.ToString), "HH:mm:ss"))

                                    'si hay definido un retraso para la apertura
                                    If IsDBNull(rst_m4.Fields("ret_ape_vie").Value) = False And rst_m4.Fields("ret_ape_vie").Value.ToString <> "" AndAlso Format(DateTime.Parse(rst_m4.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        apert1 = CDate(Format(DateTime.Parse(SumarHoras(rst_m4.Fields("vie_ap2").Value.ToString, rst_m4.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss"))

                                    End If
                                End If

                                If IsDBNull(rst_m4.Fields("vie_ci2").Value) = False AndAlso Format(DateTime.Parse(rst_m4.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    cierr1 = CDate(Format(DateTime.Parse(rst_m4.Fields("vie_ci2").Value.ToString), "HH:mm:ss"))

                                End If

                                'si la partición es de apertura y cierre por horario
                                If IsDBNull(rst_m4.Fields("vie_ap2").Value) = True OrElse Format(DateTime.Parse(rst_m4.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or apert1 < tiemp_act Or cierr1 < tiemp_act Then
                                    ' Slot-2 flags return immediately, skipping the remaining day
                                    ' blocks.
                                    fuera_h = True
                                    GoTo fin
                                End If

                            Catch ex As Exception
                                Err.Clear()
                                ' Error context for slot 2 on Friday (dia 5).
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_apert - activo 2 - dia 5 - " & cuenta_m4 & " num_part: " & num_part_m4)
                            End Try
                        End If

                        'SABADO
                        If dia = 6 Then
                            ' Saturday slot 2 reads sab_ap2 and sab_ci2 with ret_ape_sab.
                            Try
                                If IsDBNull(rst_m4.Fields("sab_ap2").Value) = False AndAlso Format(DateTime.Parse(rst_m4.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    apert1 = CDate(Format(DateTime.Parse(rst_m4.Fields("sab_ap2").Value.ToString), "HH:mm:ss"))

                                    'si hay definido un retraso para la apertura
                                    If IsDBNull(rst_m4.Fields("ret_ape_sab").Value) = False And rst_m4.Fields("ret_ape_sab").Value.ToString <> "" AndAlso Format(DateTime.Parse(rst_m4.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        apert1 = CDate(Format(DateTime.Parse(SumarHoras(rst_m4.Fields("sab_ap2").Value.ToString, rst_m4.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss"))

                                    End If
                                End If

                                If IsDBNull(rst_m4.Fields("sab_ci2").Value) = False AndAlso Format(DateTime.Parse(rst_m4.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    cierr1 = CDate(Format(DateTime.Parse(rst_m4.Fields("sab_ci2").Value.ToString), "HH:mm:ss"))

                                End If

                                'si la partición es de apertura y cierre por horario
                                If IsDBNull(rst_m4.Fields("sab_ap2").Value) = True OrElse Format(DateTime.Parse(rst_m4.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or apert1 < tiemp_act Or cierr1 < tiemp_act Then
                                    ' Example: Saturday slot 2 17:00–22:00, now 16:00. Both times
                                    ' are later than now, nothing is flagged, and the function
                                    ' returns False.
                                    fuera_h = True
                                    GoTo fin
                                End If

                            Catch ex As Exception
                                Err.Clear()
                                ' Error context for slot 2 on Saturday (dia 6).
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_apert - activo 2 - dia 6 - " & cuenta_m4 & " num_part: " & num_part_m4)
                            End Try
                        End If

                        'DOMINGO
                        If dia = 7 Then
                            ' Sunday slot 2 reads dom_ap2 and dom_ci2 with ret_ape_dom.
                            Try
                                If IsDBNull(rst_m4.Fields("dom_ap2").Value) = False AndAlso Format(DateTime.Parse(rst_m4.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    apert1 = CDate(Format(DateTime.Parse(rst_m4.Fields("dom_ap2").Value.ToString), "HH:mm:ss"))

                                    'si hay definido un retraso para la apertura
                                    If IsDBNull(rst_m4.Fields("ret_ape_dom").Value) = False And rst_m4.Fields("ret_ape_dom").Value.ToString <> "" AndAlso Format(DateTime.Parse(rst_m4.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        apert1 = CDate(Format(DateTime.Parse(SumarHoras(rst_m4.Fields("dom_ap2").Value.ToString, rst_m4.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss"))

                                    End If
                                End If

                                If IsDBNull(rst_m4.Fields("dom_ci2").Value) = False AndAlso Format(DateTime.Parse(rst_m4.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    cierr1 = CDate(Format(DateTime.Parse(rst_m4.Fields("dom_ci2").Value.ToString), "HH:mm:ss"))

                                End If

                                'si la partición es de apertura y cierre por horario
                                If IsDBNull(rst_m4.Fields("dom_ap2").Value) = True OrElse Format(DateTime.Parse(rst_m4.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or apert1 < tiemp_act Or cierr1 < tiemp_act Then
                                    ' Last possible flag; beyond this point only the False result
                                    ' remains.
                                    fuera_h = True
                                    GoTo fin
                                End If

                            Catch ex As Exception
                                Err.Clear()
                                ' Error context for slot 2 on Sunday (dia 7).
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_apert - activo 2 - dia 7 - " & cuenta_m4 & " num_part: " & num_part_m4)
                            End Try
                        End If

                    End If
                End If
            End If

            ' Reached only when no slot check jumped to fin; the recordset is closed before the
            ' result is returned.
            rst_m4.Close()
            ' Every path through here yields False, whatever the blocks above assigned to apert1
            ' and cierr1.
            fuera_h = False

        Catch ex As Exception
            ' Handles failures outside the day blocks, such as the query itself or the reads of
            ' activo1 and activo2. fuera_h is still False here, since it only turns True right
            ' before GoTo fin.
            Err.Clear()

            If Not rst_m4 Is Nothing Then
                ' The recordset is closed only when its State is above zero, that is, when it is
                ' open.
                If rst_m4.State > 0 Then
                    rst_m4.Filter = ""
                    rst_m4.Close()
                End If
                rst_m4 = Nothing
            End If
            ' This message carries no account or partition, unlike the per-day messages.
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_apert")
        End Try

fin:
        ' Both the True jumps and every other path end here; True comes only from a flagged slot.
        ' Only the True jumps arrive with the recordset still open.
        If Not rst_m4 Is Nothing AndAlso rst_m4.State > 0 Then rst_m4.Close()
        Return fuera_h

    End Function

End Module
