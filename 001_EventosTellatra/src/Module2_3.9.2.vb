' Decides, for one account and partition number, whether the current time of day has passed
' today's opening in the horario table. It reads one row of that table through the shared ADODB
' connection dbs and picks today's columns by weekday. It then builds an opening time, with an
' optional delay merged in by SumarHoras, and a closing time, and tests both against the current
' time in up to two windows. A passing first-window test returns True, or it jumps to the second
' window when that window is active and the first closing time has passed; a first window that
' does not pass falls through to the second window as well. Every exit, including errors reported
' through errors_log, passes the SALIR label, which closes the recordset if it is still open
' before returning.
Imports System.ServiceProcess
Imports System.Configuration.Install
Imports ADODB

Partial Module Module2_3


    ''' <summary>
    ''' Returns True when the current time of day passes a window test for today's columns, and
    ''' False otherwise, including when no row matches or the outer catch runs. Both parameters are
    ''' placed in the SQL text with single quotes doubled, so an apostrophe in a value still gives a
    ''' valid string literal. Only the first returned row is examined, and each window reads only
    ''' the columns for the day given by dia_trab.
    ''' </summary>
    Private Function pasada_apert(ByVal cuenta_m3 As String, ByVal num_part_m3 As String) As Boolean
        ' Set to True only immediately before a GoTo SALIR; every other route leaves it False.
        Dim resultado As Boolean
        Dim rs_horario As New ADODB.Recordset
        ' Runs from 1 for Monday to 7 for Sunday because Weekday is called with vbMonday; each
        ' value selects one block in each window section.
        Dim dia_trab As Integer
        ' Closing time of the window being tested. It is assigned only when the closing column is
        ' set, so otherwise it keeps its last value. That is the Date default (midnight on the
        ' default date) in the first window, or the first window's closing time when the second
        ' window's closing column is empty.
        Dim fecha_h As Date
        ' Opening time of the window being tested. It is replaced by the SumarHoras result when
        ' the day has a non-midnight delay, and like fecha_h it starts at the Date default and
        ' keeps any earlier value.
        Dim hora_ant_h As Date
        ' Current time of day, held as a Date on the default date so that it compares directly
        ' with schedule times built the same way.
        Dim hora_sis_h As Date

        ' Default answer; the outer catch and the fall-through path both return this value
        ' unchanged.
        resultado = False
        Try
            ' With vbMonday as the first day, a Wednesday gives 3 and selects the mie_ columns
            ' below.
            dia_trab = Weekday(Now, vbMonday)
            'Tengo que utilizar siempre la Hora de Madrid para todos los cálculos-------------
            Dim fecha_act As Date = Now
            ' ToUniversalTime followed by ToLocalTime on the next line returns the value to the
            ' machine's local clock.
            fecha_act = fecha_act.ToUniversalTime
            ' Format keeps only HH:mm:ss, and the implicit conversion from string to Date places
            ' that time on the default date. For example, 10:30:15 on any day becomes just
            ' 10:30:15, built the same way as the schedule values.
            hora_sis_h = Format(fecha_act.ToLocalTime, "HH:mm:ss")
            '-----------------------------------------------------------------------------------
            rs_horario.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m3, "'", "''") & "' and num_part = '" & Replace(num_part_m3, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            ' An empty result skips both window sections and reaches the Close below with
            ' resultado False; when several rows match, only the first is read.
            If Not rs_horario.EOF Then
                '=========================================================================================================================
                '================================= PRIMER COMIENZO DE HORARIOS ==========================================================
                '=========================================================================================================================
                If Not IsDBNull(rs_horario.Fields("activo1").Value) Then
                    ' The flag is compared by its text, so a boolean True field, whose text is
                    ' "True", passes. Any other text leaves the first window unchecked, and flow
                    ' continues at sigue_ver_hora2.
                    If rs_horario.Fields("activo1").Value.ToString = "True" Then
                        ' Only one of the seven day blocks can match dia_trab. Each block has its
                        ' own Try, so a parse failure in today's columns is logged there and flow
                        ' goes on to the second window instead of reaching the outer catch.
                        If dia_trab = 1 Then
                            Try
                                ' A null or midnight opening time means no opening is set for the
                                ' day. DateTime.Parse throws if the column text cannot be read as
                                ' a time, and that lands in this block's catch.
                                If Not IsDBNull(rs_horario.Fields("lun_ap1").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Formatting to HH:mm:ss and converting back to Date drops the
                                    ' stored date, leaving only a time of day like hora_sis_h.
                                    hora_ant_h = Format(DateTime.Parse(rs_horario.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                    'Sumar Horas de Retardo a Hora de Apertura si aplica....
                                    If Not IsDBNull(rs_horario.Fields("ret_ape_lun").Value) And rs_horario.Fields("ret_ape_lun").Value.ToString <> "" Then
                                        ' A delay stored as midnight counts as no delay, and
                                        ' hora_ant_h keeps the plain opening time.
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The SumarHoras result is parsed and trimmed to a
                                            ' time of day like the other values, then replaces the
                                            ' plain opening time assigned above.
                                            hora_ant_h = Format(DateTime.Parse(SumarHoras(rs_horario.Fields("lun_ap1").Value.ToString, rs_horario.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' Closing time for the first window, read only when it is set;
                                ' midnight counts as unset here as well.
                                If Not IsDBNull(rs_horario.Fields("lun_ci1").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha_h = Format(DateTime.Parse(rs_horario.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Or and OrElse share a precedence level and are evaluated left to
                                ' right, so this is a single OR of four tests; OrElse only keeps
                                ' the midnight check from parsing a null column. Example: lun_ap1
                                ' 09:00, no delay, lun_ci1 14:00. At 10:30 the test passes because
                                ' 09:00 < 10:30. At 08:00 both times are still ahead, so it fails
                                ' and flow drops to the second window. With lun_ci1 unset, fecha_h
                                ' is still midnight and the test passes at any time after
                                ' 00:00:00.
                                If IsDBNull(rs_horario.Fields("lun_ap1").Value) OrElse Format(DateTime.Parse(rs_horario.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ant_h < hora_sis_h Or fecha_h < hora_sis_h Then
                                    'Hay que comprobar ahora el horario 2, si aplica...
                                    If rs_horario.Fields("activo2").Value.ToString = "True" AndAlso fecha_h < hora_sis_h Then
                                        GoTo sigue_ver_hora2 'salta al segundo horario...
                                    Else
                                        ' A True answer skips the second window and the Close
                                        ' below; SALIR closes the recordset instead.
                                        resultado = True
                                        GoTo SALIR
                                    End If
                                End If
                            Catch ex As Exception
                                ' After logging with the window, the day number and the account in
                                ' the context text, control passes the remaining day blocks and
                                ' reaches sigue_ver_hora2.
                                Err.Clear()
                                errors_log((ex.Message), "Servicio Eventos - Module2.3 - pasada_apert - activo 1 - dia 1 - " & cuenta_m3 & " num_part: " & num_part_m3)
                            End Try
                        End If
                        ' Tuesday block: the same steps as Monday, using the mar_ columns and
                        ' ret_ape_mar for the delay.
                        If dia_trab = 2 Then
                            Try
                                If Not IsDBNull(rs_horario.Fields("mar_ap1").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ant_h = Format(DateTime.Parse(rs_horario.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                    'Sumar Horas de Retardo a Hora de Apertura si aplica....
                                    If Not IsDBNull(rs_horario.Fields("ret_ape_mar").Value) And rs_horario.Fields("ret_ape_mar").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ant_h = Format(DateTime.Parse(SumarHoras(rs_horario.Fields("mar_ap1").Value.ToString, rs_horario.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_horario.Fields("mar_ci1").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha_h = Format(DateTime.Parse(rs_horario.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' When mar_ap1 is null, the first test is already true and nothing
                                ' else is parsed. hora_ant_h is then never read for its default,
                                ' because the opening checks above were skipped.
                                If IsDBNull(rs_horario.Fields("mar_ap1").Value) OrElse Format(DateTime.Parse(rs_horario.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ant_h < hora_sis_h Or fecha_h < hora_sis_h Then
                                    'Hay que comprobar ahora el horario 2, si aplica...
                                    If rs_horario.Fields("activo2").Value.ToString = "True" AndAlso fecha_h < hora_sis_h Then
                                        GoTo sigue_ver_hora2 'salta al segundo horario...
                                    Else
                                        resultado = True
                                        GoTo SALIR
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' The context text carries the window number and the dia_trab
                                ' value, so each log line shows which day's columns failed.
                                errors_log((ex.Message), "Servicio Eventos - Module2.3 - pasada_apert - activo 1 - dia 2 - " & cuenta_m3 & " num_part: " & num_part_m3)
                            End Try
                        End If
                        ' Wednesday block, using the mie_ columns and ret_ape_mie.
                        If dia_trab = 3 Then
                            Try
                                If Not IsDBNull(rs_horario.Fields("mie_ap1").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ant_h = Format(DateTime.Parse(rs_horario.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                    'Sumar Horas de Retardo a Hora de Apertura si aplica....
                                    If Not IsDBNull(rs_horario.Fields("ret_ape_mie").Value) And rs_horario.Fields("ret_ape_mie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ant_h = Format(DateTime.Parse(SumarHoras(rs_horario.Fields("mie_ap1").Value.ToString, rs_horario.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_horario.Fields("mie_ci1").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha_h = Format(DateTime.Parse(rs_horario.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' The comparisons are strict. With mie_ap1 09:00, no delay and the
                                ' clock at exactly 09:00:00, 09:00 < 09:00 is false, so the
                                ' opening counts as passed from 09:00:01 onward, unless the
                                ' closing test already holds.
                                If IsDBNull(rs_horario.Fields("mie_ap1").Value) OrElse Format(DateTime.Parse(rs_horario.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ant_h < hora_sis_h Or fecha_h < hora_sis_h Then
                                    'Hay que comprobar ahora el horario 2, si aplica...
                                    If rs_horario.Fields("activo2").Value.ToString = "True" AndAlso fecha_h < hora_sis_h Then
                                        GoTo sigue_ver_hora2 'salta al segundo horario...
                                    Else
                                        resultado = True
                                        GoTo SALIR
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log((ex.Message), "Servicio Eventos - Module2.3 - pasada_apert - activo 1 - dia 3 - " & cuenta_m3 & " num_part: " & num_part_m3)
                            End Try
                        End If
                        ' Thursday block, using the jue_ columns and ret_ape_jue.
                        If dia_trab = 4 Then
                            Try
                                If Not IsDBNull(rs_horario.Fields("jue_ap1").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ant_h = Format(DateTime.Parse(rs_horario.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                    'Sumar Horas de Retardo a Hora de Apertura si aplica....
                                    If Not IsDBNull(rs_horario.Fields("ret_ape_jue").Value) And rs_horario.Fields("ret_ape_jue").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ant_h = Format(DateTime.Parse(SumarHoras(rs_horario.Fields("jue_ap1").Value.ToString, rs_horario.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_horario.Fields("jue_ci1").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha_h = Format(DateTime.Parse(rs_horario.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' When a delay applies, this compares the delayed time from
                                ' SumarHoras, not jue_ap1 itself. The null and midnight checks
                                ' still look at the raw jue_ap1 column.
                                If IsDBNull(rs_horario.Fields("jue_ap1").Value) OrElse Format(DateTime.Parse(rs_horario.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ant_h < hora_sis_h Or fecha_h < hora_sis_h Then
                                    'Hay que comprobar ahora el horario 2, si aplica...
                                    If rs_horario.Fields("activo2").Value.ToString = "True" AndAlso fecha_h < hora_sis_h Then
                                        GoTo sigue_ver_hora2 'salta al segundo horario...
                                    Else
                                        resultado = True
                                        GoTo SALIR
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log((ex.Message), "Servicio Eventos - Module2.3 - pasada_apert - activo 1 - dia 4 - " & cuenta_m3 & " num_part: " & num_part_m3)
                            End Try
                        End If
                        ' Friday block, using the vie_ columns and ret_ape_vie.
                        If dia_trab = 5 Then
                            Try
                                If Not IsDBNull(rs_horario.Fields("vie_ap1").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ant_h = Format(DateTime.Parse(rs_horario.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                    'Sumar Horas de Retardo a Hora de Apertura si aplica....
                                    If Not IsDBNull(rs_horario.Fields("ret_ape_vie").Value) And rs_horario.Fields("ret_ape_vie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ant_h = Format(DateTime.Parse(SumarHoras(rs_horario.Fields("vie_ap1").Value.ToString, rs_horario.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_horario.Fields("vie_ci1").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha_h = Format(DateTime.Parse(rs_horario.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' The fecha_h test does not depend on the opening at all, so a
                                ' passed closing time makes this test true even when the opening
                                ' time is still ahead.
                                If IsDBNull(rs_horario.Fields("vie_ap1").Value) OrElse Format(DateTime.Parse(rs_horario.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ant_h < hora_sis_h Or fecha_h < hora_sis_h Then
                                    'Hay que comprobar ahora el horario 2, si aplica...
                                    If rs_horario.Fields("activo2").Value.ToString = "True" AndAlso fecha_h < hora_sis_h Then
                                        GoTo sigue_ver_hora2 'salta al segundo horario...
                                    Else
                                        resultado = True
                                        GoTo SALIR
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log((ex.Message), "Servicio Eventos - Module2.3 - pasada_apert - activo 1 - dia 5 - " & cuenta_m3 & " num_part: " & num_part_m3)
                            End Try
                        End If
                        ' Saturday block, using the sab_ columns and ret_ape_sab.
                        If dia_trab = 6 Then
                            Try
                                If Not IsDBNull(rs_horario.Fields("sab_ap1").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ant_h = Format(DateTime.Parse(rs_horario.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                    'Sumar Horas de Retardo a Hora de Apertura si aplica....
                                    If Not IsDBNull(rs_horario.Fields("ret_ape_sab").Value) And rs_horario.Fields("ret_ape_sab").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ant_h = Format(DateTime.Parse(SumarHoras(rs_horario.Fields("sab_ap1").Value.ToString, rs_horario.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_horario.Fields("sab_ci1").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha_h = Format(DateTime.Parse(rs_horario.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_horario.Fields("sab_ap1").Value) OrElse Format(DateTime.Parse(rs_horario.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ant_h < hora_sis_h Or fecha_h < hora_sis_h Then
                                    'Hay que comprobar ahora el horario 2, si aplica...
                                    If rs_horario.Fields("activo2").Value.ToString = "True" AndAlso fecha_h < hora_sis_h Then
                                        GoTo sigue_ver_hora2 'salta al segundo horario...
                                    Else
                                        resultado = True
                                        GoTo SALIR
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log((ex.Message), "Servicio Eventos - Module2.3 - pasada_apert - activo 1 - dia 6 - " & cuenta_m3 & " num_part: " & num_part_m3)
                            End Try
                        End If
                        ' Sunday block, reached when dia_trab is 7, using the dom_ columns and
                        ' ret_ape_dom.
                        If dia_trab = 7 Then
                            Try
                                If Not IsDBNull(rs_horario.Fields("dom_ap1").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ant_h = Format(DateTime.Parse(rs_horario.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                    'Sumar Horas de Retardo a Hora de Apertura si aplica....
                                    If Not IsDBNull(rs_horario.Fields("ret_ape_dom").Value) And rs_horario.Fields("ret_ape_dom").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ant_h = Format(DateTime.Parse(SumarHoras(rs_horario.Fields("dom_ap1").Value.ToString, rs_horario.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_horario.Fields("dom_ci1").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha_h = Format(DateTime.Parse(rs_horario.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_horario.Fields("dom_ap1").Value) OrElse Format(DateTime.Parse(rs_horario.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ant_h < hora_sis_h Or fecha_h < hora_sis_h Then
                                    'Hay que comprobar ahora el horario 2, si aplica...
                                    If rs_horario.Fields("activo2").Value.ToString = "True" AndAlso fecha_h < hora_sis_h Then
                                        GoTo sigue_ver_hora2 'salta al segundo horario...
                                    Else
                                        resultado = True
                                        GoTo SALIR
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' As in the other first-window handlers, the error is logged and
                                ' flow continues to the second window.
                                errors_log((ex.Message), "Servicio Eventos - Module2.3 - pasada_apert - activo 1 - dia 7 - " & cuenta_m3 & " num_part: " & num_part_m3)
                            End Try
                        End If
                    End If
                End If

' Reached by a GoTo from a first-window block, or by falling through. Falling through happens when
' activo1 is null or not "True", when today's first-window test fails, or after a first-window
' error is logged. hora_ant_h and fecha_h keep any values the first window set.
sigue_ver_hora2:
                '=========================================================================================================================
                '================================= SEGUNDO COMIENZO DE HORARIOS ==========================================================
                '=========================================================================================================================
                If Not IsDBNull(rs_horario.Fields("activo2").Value) Then
                    ' The second window is tested only when activo2 reads "True"; otherwise flow
                    ' goes straight to the Close below and a False answer.
                    If rs_horario.Fields("activo2").Value.ToString = "True" Then
                        ' Monday second window: lun_ap2 and lun_ci2 supply the times, but the
                        ' delay still comes from ret_ape_lun, the same column used by the first
                        ' window.
                        If dia_trab = 1 Then
                            Try
                                If Not IsDBNull(rs_horario.Fields("lun_ap2").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ant_h = Format(DateTime.Parse(rs_horario.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                    'Sumar Horas de Retardo a Hora de Apertura si aplica....
                                    If Not IsDBNull(rs_horario.Fields("ret_ape_lun").Value) And rs_horario.Fields("ret_ape_lun").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ant_h = Format(DateTime.Parse(SumarHoras(rs_horario.Fields("lun_ap2").Value.ToString, rs_horario.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' When lun_ci2 is unset, fecha_h keeps the first window's closing
                                ' time, or midnight. On the GoTo path that earlier time is already
                                ' before hora_sis_h, so the test below passes.
                                If Not IsDBNull(rs_horario.Fields("lun_ci2").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha_h = Format(DateTime.Parse(rs_horario.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' There is no further window. A passing test answers True; a
                                ' failing one falls out of the blocks to the Close and a False
                                ' answer.
                                If IsDBNull(rs_horario.Fields("lun_ap2").Value) OrElse Format(DateTime.Parse(rs_horario.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ant_h < hora_sis_h Or fecha_h < hora_sis_h Then
                                    resultado = True
                                    GoTo SALIR
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' An error here is logged, and flow continues to the Close below,
                                ' so the answer is False.
                                errors_log((ex.Message), "Servicio Eventos - Module2.3 - pasada_apert - activo 2 - dia 1 - " & cuenta_m3 & " num_part: " & num_part_m3)
                            End Try
                        End If
                        ' Tuesday second window, using mar_ap2 and mar_ci2 with ret_ape_mar.
                        If dia_trab = 2 Then
                            Try
                                If Not IsDBNull(rs_horario.Fields("mar_ap2").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ant_h = Format(DateTime.Parse(rs_horario.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                    'Sumar Horas de Retardo a Hora de Apertura si aplica....
                                    If Not IsDBNull(rs_horario.Fields("ret_ape_mar").Value) And rs_horario.Fields("ret_ape_mar").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ant_h = Format(DateTime.Parse(SumarHoras(rs_horario.Fields("mar_ap2").Value.ToString, rs_horario.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_horario.Fields("mar_ci2").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha_h = Format(DateTime.Parse(rs_horario.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example on the GoTo path: the first window closed at 14:00, the
                                ' time is now 15:00, mar_ap2 is 16:00 and mar_ci2 is 20:00.
                                ' Neither 16:00 nor 20:00 is before 15:00 and mar_ap2 is set, so
                                ' the method answers False. At 16:30 it answers True.
                                If IsDBNull(rs_horario.Fields("mar_ap2").Value) OrElse Format(DateTime.Parse(rs_horario.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ant_h < hora_sis_h Or fecha_h < hora_sis_h Then
                                    resultado = True
                                    GoTo SALIR
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log((ex.Message), "Servicio Eventos - Module2.3 - pasada_apert - activo 2 - dia 2 - " & cuenta_m3 & " num_part: " & num_part_m3)
                            End Try
                        End If
                        ' Wednesday second window, using mie_ap2 and mie_ci2 with ret_ape_mie.
                        If dia_trab = 3 Then
                            Try
                                If Not IsDBNull(rs_horario.Fields("mie_ap2").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ant_h = Format(DateTime.Parse(rs_horario.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                    'Sumar Horas de Retardo a Hora de Apertura si aplica....
                                    If Not IsDBNull(rs_horario.Fields("ret_ape_mie").Value) And rs_horario.Fields("ret_ape_mie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ant_h = Format(DateTime.Parse(SumarHoras(rs_horario.Fields("mie_ap2").Value.ToString, rs_horario.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_horario.Fields("mie_ci2").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha_h = Format(DateTime.Parse(rs_horario.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_horario.Fields("mie_ap2").Value) OrElse Format(DateTime.Parse(rs_horario.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ant_h < hora_sis_h Or fecha_h < hora_sis_h Then
                                    resultado = True
                                    GoTo SALIR
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log((ex.Message), "Servicio Eventos - Module2.3 - pasada_apert - activo 2 - dia 3 - " & cuenta_m3 & " num_part: " & num_part_m3)
                            End Try
                        End If
                        ' Thursday second window, using jue_ap2 and jue_ci2 with ret_ape_jue.
                        If dia_trab = 4 Then
                            Try
                                If Not IsDBNull(rs_horario.Fields("jue_ap2").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ant_h = Format(DateTime.Parse(rs_horario.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                    'Sumar Horas de Retardo a Hora de Apertura si aplica....
                                    If Not IsDBNull(rs_horario.Fields("ret_ape_jue").Value) And rs_horario.Fields("ret_ape_jue").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ant_h = Format(DateTime.Parse(SumarHoras(rs_horario.Fields("jue_ap2").Value.ToString, rs_horario.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_horario.Fields("jue_ci2").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha_h = Format(DateTime.Parse(rs_horario.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_horario.Fields("jue_ap2").Value) OrElse Format(DateTime.Parse(rs_horario.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ant_h < hora_sis_h Or fecha_h < hora_sis_h Then
                                    resultado = True
                                    GoTo SALIR
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log((ex.Message), "Servicio Eventos - Module2.3 - pasada_apert - activo 2 - dia 4 - " & cuenta_m3 & " num_part: " & num_part_m3)
                            End Try
                        End If
                        ' Friday second window, using vie_ap2 and vie_ci2 with ret_ape_vie.
                        If dia_trab = 5 Then
                            Try
                                If Not IsDBNull(rs_horario.Fields("vie_ap2").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ant_h = Format(DateTime.Parse(rs_horario.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                    'Sumar Horas de Retardo a Hora de Apertura si aplica....
                                    If Not IsDBNull(rs_horario.Fields("ret_ape_vie").Value) And rs_horario.Fields("ret_ape_vie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ant_h = Format(DateTime.Parse(SumarHoras(rs_horario.Fields("vie_ap2").Value.ToString, rs_horario.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_horario.Fields("vie_ci2").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha_h = Format(DateTime.Parse(rs_horario.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_horario.Fields("vie_ap2").Value) OrElse Format(DateTime.Parse(rs_horario.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ant_h < hora_sis_h Or fecha_h < hora_sis_h Then
                                    resultado = True
                                    GoTo SALIR
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log((ex.Message), "Servicio Eventos - Module2.3 - pasada_apert - activo 2 - dia 5 - " & cuenta_m3 & " num_part: " & num_part_m3)
                            End Try
                        End If
                        ' Saturday second window, using sab_ap2 and sab_ci2 with ret_ape_sab.
                        If dia_trab = 6 Then
                            Try
                                If Not IsDBNull(rs_horario.Fields("sab_ap2").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ant_h = Format(DateTime.Parse(rs_horario.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                    'Sumar Horas de Retardo a Hora de Apertura si aplica....
                                    If Not IsDBNull(rs_horario.Fields("ret_ape_sab").Value) And rs_horario.Fields("ret_ape_sab").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ant_h = Format(DateTime.Parse(SumarHoras(rs_horario.Fields("sab_ap2").Value.ToString, rs_horario.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_horario.Fields("sab_ci2").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha_h = Format(DateTime.Parse(rs_horario.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_horario.Fields("sab_ap2").Value) OrElse Format(DateTime.Parse(rs_horario.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ant_h < hora_sis_h Or fecha_h < hora_sis_h Then
                                    resultado = True
                                    GoTo SALIR
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log((ex.Message), "Servicio Eventos - Module2.3 - pasada_apert - activo 2 - dia 6 - " & cuenta_m3 & " num_part: " & num_part_m3)
                            End Try
                        End If
                        ' Sunday second window, using dom_ap2 and dom_ci2 with ret_ape_dom.
                        If dia_trab = 7 Then
                            Try
                                If Not IsDBNull(rs_horario.Fields("dom_ap2").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ant_h = Format(DateTime.Parse(rs_horario.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                    'Sumar Horas de Retardo a Hora de Apertura si aplica....
                                    If Not IsDBNull(rs_horario.Fields("ret_ape_dom").Value) And rs_horario.Fields("ret_ape_dom").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ant_h = Format(DateTime.Parse(SumarHoras(rs_horario.Fields("dom_ap2").Value.ToString, rs_horario.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_horario.Fields("dom_ci2").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha_h = Format(DateTime.Parse(rs_horario.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_horario.Fields("dom_ap2").Value) OrElse Format(DateTime.Parse(rs_horario.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ant_h < hora_sis_h Or fecha_h < hora_sis_h Then
                                    resultado = True
                                    GoTo SALIR
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log((ex.Message), "Servicio Eventos - Module2.3 - pasada_apert - activo 2 - dia 7 - " & cuenta_m3 & " num_part: " & num_part_m3)
                            End Try
                        End If
                    End If
                End If
            End If
            ' Reached when no row matched or no window test passed, including after logged
            ' day-block errors; the True paths skip this Close and close at SALIR instead.
            rs_horario.Close()
            ' Sets the False answer again for every path that arrives here.
            resultado = False
        Catch ex As Exception
            ' Errors outside the per-day handlers, such as the Open or the first field reads
            ' failing, land here with resultado still False.
            Err.Clear()
            If Not rs_horario Is Nothing Then
                ' Only an open recordset is closed, and the variable is then set to Nothing, so
                ' the check at SALIR skips it on this path.
                If rs_horario.State > 0 Then
                    rs_horario.Filter = ""
                    rs_horario.Close()
                End If
                rs_horario = Nothing
            End If

            ' Unlike the per-day handlers, this context text has no window or day, because the
            ' failure may come before either is chosen.
            errors_log((ex.Message), "Servicio Eventos - Module2.3 - pasada_apert")
        End Try

' Every True result arrives here by GoTo, and every other path reaches here with resultado still
' False. Only the GoTo arrives with the recordset still open.
SALIR:
        If Not rs_horario Is Nothing AndAlso rs_horario.State > 0 Then rs_horario.Close()
        ' True comes only from a passing window test. False covers no matching row, inactive or
        ' failing windows, and any error caught above.
        Return resultado
    End Function


End Module
