' Decides whether one account and partition is past its closing time right now, by comparing
' today's opening and closing times from its horario row with the local clock. The function finds
' the weekday (Monday 1, Sunday 7) and runs seven per-day Try blocks for shift 1, then seven for
' shift 2; only today's block in each shift does any work. Shift 1 leaves its overdue verdict to
' shift 2 whenever shift 2 is active, and every shift-2 outcome returns at once. inicio_dia and
' final_dia are shared, so a null or midnight shift-2 time keeps shift 1's value. Every other
' path, including errors, yields False, and the Finally closes the recordset.
Imports System.IO.StreamReader
Imports System.Math
Imports System.Array
Imports System.String
Imports System.Object
Imports System.Timers.Timer
Imports System.ServiceProcess
Imports System.Configuration.Install
Imports ADODB.Recordset
Imports ADODB.Connection
Imports Microsoft.Win32
Imports Eventos_Tellatra.Module1
Partial Module Module2_6


    'Funcion para validar si la alarma debe estar en pasada de cierre
    Private Function pasada_cierre(ByVal cuenta_m6 As String, ByVal num_part_m6 As String) As Boolean
        ' Weekday with FirstDayOfWeek.Monday numbers Monday 1 through Sunday 7. Each shift has one
        ' If per value, so exactly one block per shift can match; a Thursday gives 4, and only the
        ' jue_ blocks run.
        Dim dia_semana As Integer
        ' Opened once, and only its first row is read. Every Exit Function inside the shift blocks
        ' passes through the outer Finally, which closes the recordset if it is still open.
        Dim rsHorario As New ADODB.Recordset
        ' Apart from Hora_Utc, each of these is assigned a "HH:mm:ss" string, so each holds a time
        ' of day on the same default date and < and > compare clock times only. inicio_dia and
        ' final_dia start at midnight and are overwritten only by usable schedule fields, so a
        ' block can end up comparing against a value an earlier block set.
        Dim inicio_dia, final_dia, Hora_Actual, Hora_Utc As Date

        ' False is the default. Every assignment of True below is followed at once by Exit
        ' Function, so any path that ends another way, including the outer Catch, returns False.
        pasada_cierre = False

        ' Failures outside the per-day blocks, such as opening the recordset or reading activo1 or
        ' activo2, land in the outer Catch. Failures inside a day block are caught by that block's
        ' own Catch and never reach it.
        Try
            ' The weekday and the time come from two separate reads of Now, so a call made exactly
            ' as midnight passes can pair one day's weekday with the next day's time.
            dia_semana = Weekday(Now, FirstDayOfWeek.Monday)
            ' The UTC value is turned back into local time on the next line, so Hora_Actual ends
            ' up as local clock time.
            Hora_Utc = Now.ToUniversalTime

            ' Formatting drops the date and any fraction of a second, and assigning the string to
            ' a Date puts the time on the default date. For example, 14:05:37.812 today becomes
            ' 14:05:37, directly comparable with schedule times parsed the same way.
            Hora_Actual = Format(Hora_Utc.ToLocalTime, "HH:mm:ss")
            ' Single quotes are doubled so an account or partition containing a quote stays inside
            ' its SQL literal. Only the first matching row is ever read.
            rsHorario.Open("select * from horario where cuenta_mst = '" & Strings.Replace(cuenta_m6, "'", "''") & "' and num_part = '" & Strings.Replace(num_part_m6, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' With no matching row, both shifts are skipped and the function closes the recordset
            ' and returns False.
            If rsHorario.EOF = False Then
                ' A null activo1 skips all seven shift-1 blocks; shift 2 is still considered on
                ' its own activo2 flag.
                If IsDBNull(rsHorario.Fields("activo1").Value()) = False Then
                    ' The flag is compared as text, so only a value whose ToString is exactly
                    ' "True" turns shift 1 on; any other text leaves it off.
                    If rsHorario.Fields("activo1").Value().ToString = "True" Then
                        'PROBLEMA PARA GUARDAR EN HORARIO UNA HORA FINAL 00:00:00 02/06/2015

                        Try
                            ' Shift 1 returns from the function only when it finds the alarm
                            ' overdue and shift 2 is not active. Its not-overdue outcomes leave
                            ' with Exit Try, so the shift
                            ' 2 checks further down still run and can still report overdue.
                            If dia_semana = 1 Then 'Horarios activos 1
                                ' The Monday close time lun_ci1 counts only when it is not null
                                ' and its formatted time is not 00:00:00. A stored midnight close
                                ' is treated as unset, and final_dia keeps its earlier value,
                                ' which is midnight in shift 1. A value DateTime.Parse cannot read
                                ' throws to this block's Catch.
                                If IsDBNull(rsHorario.Fields("lun_ci1").Value()) = False AndAlso Format(DateTime.Parse(rsHorario.Fields("lun_ci1").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    'traer la ultima hora,  no importa si termina en otro dia
                                    final_dia = Format(DateTime.Parse(rsHorario.Fields("lun_ci1").Value().ToString), "HH:mm:ss")
                                    ' This And does not short-circuit, so the empty-text test also
                                    ' runs on a null field. DBNull's text is empty, so the test is
                                    ' False and the parse after AndAlso never sees a null. Only a
                                    ' non-empty, non-midnight ret_sal_lun changes final_dia.
                                    If IsDBNull(rsHorario.Fields("ret_sal_lun").Value()) = False And rsHorario.Fields("ret_sal_lun").Value().ToString <> "" AndAlso Format(DateTime.Parse(rsHorario.Fields("ret_sal_lun").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' final_dia becomes what SumarHoras returns for lun_ci1
                                        ' and ret_sal_lun, parsed and reformatted so it is again a
                                        ' plain time of day. A result DateTime.Parse cannot read
                                        ' throws to this block's Catch, and shift 1 then gives no
                                        ' verdict for Monday.
                                        final_dia = Format(DateTime.Parse(SumarHoras(rsHorario.Fields("lun_ci1").Value.ToString, rsHorario.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                ' The opening time matters only to the overnight test below. When
                                ' lun_ap1 is null or midnight, inicio_dia stays at midnight, which
                                ' is never greater than final_dia, so the overnight branch is
                                ' skipped and only the close-time test applies.
                                If IsDBNull(rsHorario.Fields("lun_ap1").Value()) = False AndAlso Format(DateTime.Parse(rsHorario.Fields("lun_ap1").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    inicio_dia = Format(DateTime.Parse(rsHorario.Fields("lun_ap1").Value().ToString), "HH:mm:ss")
                                End If

                                ' Validamos inicio y final dia con hora actual
                                If inicio_dia > final_dia Then ' esto solo se cumple para cuando el horario inicia en un dia y termina en otro
                                    'si hora actual esta menor a las 23:59
                                    Dim Fin As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' This is the overnight span, e.g. open 22:00 and close 06:00.
                                    ' At 23:15, 22:00 < 23:15, so the alarm is not overdue. The
                                    ' Fin test always holds, because Hora_Actual is a whole-second
                                    ' time no later than 23:59:59.
                                    If (Hora_Actual <= Fin) And (inicio_dia < Hora_Actual) Then
                                        pasada_cierre = False
                                        ' Exit Try leaves only the Monday block. The remaining
                                        ' shift-1 blocks skip because the day does not match, and
                                        ' shift 2 still runs if active, so a shift-2 verdict can
                                        ' replace this False.
                                        Exit Try
                                    Else
                                        ' In the same overnight span at 03:00, the 06:00 close is
                                        ' still ahead, so the result is not overdue. At 10:00
                                        ' neither test holds, and control drops to the close-time
                                        ' test below, which finds the close passed.
                                        If (Hora_Actual <= Fin) And (final_dia > Hora_Actual) Then
                                            pasada_cierre = False
                                            Exit Try
                                        End If
                                    End If
                                Else
                                    'Si inicio_dia no es mayior que final_dia y la hoara actual es menor que final_dia, la cuenta debe estar en pasada de cierre
                                End If
                                ' This test decides the same-day case, e.g. 08:00 to 18:00. At
                                ' 17:30 the close is ahead and the result is False; at 18:30 it
                                ' has passed. At exactly 18:00:00 the close already counts as
                                ' passed. The opening time plays no part, so 07:00, before
                                ' opening, also gives False.
                                If final_dia > Hora_Actual Then
                                    pasada_cierre = False
                                    ' Leaving with False here still lets an active shift 2 look at
                                    ' Monday's second span afterwards.
                                    Exit Try
                                Else
                                    'debe ir en la funcion de evento sin senal
                                    If Not IsDBNull(rsHorario.Fields("activo2").Value) AndAlso rsHorario.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    ' The activo2 test just above matches the one guarding the
                                    ' shift-2 section. Deferring therefore always hands Monday to
                                    ' a shift-2 block that will run.
                                    pasada_cierre = True
                                    ' Returning here happens only when shift 2 is not active; with
                                    ' shift 2 active, shift 2 gives the answer.
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            ' Err.Clear resets Visual Basic's legacy Err object. After logging,
                            ' execution continues into the next day's block, which does not match,
                            ' so shift 1 gives no Monday verdict and the result is left to shift 2
                            ' or the final False.
                            Err.Clear()
                            ' The context names shift 1, day 1, the account and the partition, so
                            ' each logged failure points to one schedule row and one day.
                            errors_log(ex.Message(), "Servicio Eventos - Module2.6 - Pasada Cierre - Activo 1 -  Dia 1 -  Cuenta - " & cuenta_m6 & " num_part - " & num_part_m6)
                        End Try

                        Try
                            ' Tuesday repeats the Monday logic with the mar_ columns and
                            ' ret_sal_mar, and runs only when dia_semana is 2.
                            If dia_semana = 2 Then

                                ' mar_ci1 sets the Tuesday close when it is present and not
                                ' midnight; a 19:00 close makes final_dia 19:00 before any
                                ' ret_sal_mar adjustment.
                                If IsDBNull(rsHorario.Fields("mar_ci1").Value()) = False AndAlso Format(DateTime.Parse(rsHorario.Fields("mar_ci1").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    final_dia = Format(DateTime.Parse(rsHorario.Fields("mar_ci1").Value().ToString), "HH:mm:ss")
                                    ' Unlike the other days, the midnight test for ret_sal_mar
                                    ' sits in the nested If below. The outcome is the same:
                                    ' final_dia changes only for a non-empty, non-midnight value,
                                    ' and unparseable text throws to this block's Catch.
                                    If IsDBNull(rsHorario.Fields("ret_sal_mar").Value()) = False And rsHorario.Fields("ret_sal_mar").Value().ToString <> "" Then
                                        Format(DateTime.Parse(rsHorario.Fields("ret_sal_mar").Value().ToString), "HH:mm:ss")
                                        If Format(DateTime.Parse(rsHorario.Fields("ret_sal_mar").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' With ret_sal_mar set, the SumarHoras result for
                                            ' mar_ci1 and ret_sal_mar replaces the plain close
                                            ' time as final_dia.
                                            final_dia = Format(DateTime.Parse(SumarHoras(rsHorario.Fields("mar_ci1").Value.ToString, rsHorario.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' mar_ap1 feeds only the overnight comparison. A Tuesday span such
                                ' as 20:00 to 04:00 has inicio_dia 20:00 greater than final_dia
                                ' 04:00 and takes that branch.
                                If IsDBNull(rsHorario.Fields("mar_ap1").Value()) = False AndAlso Format(DateTime.Parse(rsHorario.Fields("mar_ap1").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    inicio_dia = Format(DateTime.Parse(rsHorario.Fields("mar_ap1").Value().ToString), "HH:mm:ss")
                                End If

                                ' Validamos inicio y final dia con hora actual
                                If inicio_dia > final_dia Then
                                    'si hora actual esta menor a las 23:59
                                    Dim Fin As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' On that span at 21:30, 20:00 < 21:30, so the account is
                                    ' within hours and the block leaves with False.
                                    If (Hora_Actual <= Fin) And (inicio_dia < Hora_Actual) Then
                                        pasada_cierre = False
                                        Exit Try
                                    Else
                                        ' At 02:00 the 04:00 close is still ahead, which also
                                        ' gives False. Between 04:00 and 20:00 both tests fail,
                                        ' and the close-time test below decides.
                                        If (Hora_Actual <= Fin) And (final_dia > Hora_Actual) Then
                                            pasada_cierre = False
                                            Exit Try
                                        End If
                                    End If
                                End If
                                ' A close still ahead leaves the Tuesday block with False, so an
                                ' active shift 2 can still decide.
                                If final_dia > Hora_Actual Then
                                    'Esta cuenta debe estar en pasada de cierre
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    'Esta cuenta debe estar en alarma vencida.
                                    If Not IsDBNull(rsHorario.Fields("activo2").Value) AndAlso rsHorario.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    ' This is reached when the close has passed and activo2 is not
                                    ' "True". For example, a 19:00 close checked at 19:45 with no
                                    ' second shift returns True.
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            ' As on Monday, the failure is logged, and shift 1 gives no Tuesday
                            ' verdict.
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.6 - Pasada Cierre - Activo 1 -  Dia 2 -  Cuenta - " & cuenta_m6 & " num_part - " & num_part_m6)
                        End Try
                        Try
                            ' The Wednesday (3) block follows the same flow. It takes the close
                            ' from mie_ci1, applies the optional ret_sal_mie adjustment, takes the
                            ' opening from mie_ap1, then runs the overnight and close-time tests.
                            If dia_semana = 3 Then  'Horarios activos 1
                                If IsDBNull(rsHorario.Fields("mie_ci1").Value()) = False AndAlso Format(DateTime.Parse(rsHorario.Fields("mie_ci1").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    'traer la ultima hora,  no importa si termina en otro dia
                                    final_dia = Format(DateTime.Parse(rsHorario.Fields("mie_ci1").Value().ToString), "HH:mm:ss")
                                    ' A blank, null or midnight ret_sal_mie leaves the close at
                                    ' mie_ci1 unchanged.
                                    If IsDBNull(rsHorario.Fields("ret_sal_mie").Value()) = False And rsHorario.Fields("ret_sal_mie").Value().ToString <> "" AndAlso Format(DateTime.Parse(rsHorario.Fields("ret_sal_mie").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        final_dia = Format(DateTime.Parse(SumarHoras(rsHorario.Fields("mie_ci1").Value.ToString, rsHorario.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rsHorario.Fields("mie_ap1").Value()) = False AndAlso Format(DateTime.Parse(rsHorario.Fields("mie_ap1").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    inicio_dia = Format(DateTime.Parse(rsHorario.Fields("mie_ap1").Value().ToString), "HH:mm:ss")
                                End If

                                ' Validamos inicio y final dia con hora actual
                                If inicio_dia > final_dia Then ' esto solo se cumple para cuando el horario inicia en un dia y termina en otro
                                    'si hora actual esta menor a las 23:59
                                    Dim Fin As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Wednesday overnight example, 23:00 to 07:00: at 23:30 the
                                    ' time is after the opening, so the result is False.
                                    If (Hora_Actual <= Fin) And (inicio_dia < Hora_Actual) Then
                                        pasada_cierre = False
                                        Exit Try
                                    Else
                                        ' At 06:59 the 07:00 close is ahead, so the result is
                                        ' False. At 07:00:00 exactly, 07:00 > 07:00 fails, so the
                                        ' close counts as passed from that second on.
                                        If (Hora_Actual <= Fin) And (final_dia > Hora_Actual) Then
                                            pasada_cierre = False
                                            Exit Try
                                        End If
                                    End If
                                End If
                                ' When only mie_ci1 is set, this is the deciding test. With a
                                ' 17:00 close, 16:59:59 gives False, and 17:00:00 continues to the
                                ' overdue path.
                                If final_dia > Hora_Actual Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    'debe ir en la funcion de evento sin senal
                                    If Not IsDBNull(rsHorario.Fields("activo2").Value) AndAlso rsHorario.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    ' True here means Wednesday's close has passed and shift 2 is
                                    ' not active.
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            ' The logged label is laid out differently from days 1 and 2, but it
                            ' still names the shift, the day, the account and the partition.
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.6 - pasada_cierre - activo 1 - dia 3 - " & cuenta_m6 & " num_part: " & num_part_m6)
                        End Try

                        Try
                            ' The Thursday (4) block uses the jue_ columns and ret_sal_jue, with
                            ' the same flow as the earlier days.
                            If dia_semana = 4 Then  'Horarios activos 1
                                If IsDBNull(rsHorario.Fields("jue_ci1").Value()) = False AndAlso Format(DateTime.Parse(rsHorario.Fields("jue_ci1").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    'traer la ultima hora,  no importa si termina en otro dia
                                    final_dia = Format(DateTime.Parse(rsHorario.Fields("jue_ci1").Value().ToString), "HH:mm:ss")
                                    If IsDBNull(rsHorario.Fields("ret_sal_jue").Value()) = False And rsHorario.Fields("ret_sal_jue").Value().ToString <> "" AndAlso Format(DateTime.Parse(rsHorario.Fields("ret_sal_jue").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        final_dia = Format(DateTime.Parse(SumarHoras(rsHorario.Fields("jue_ci1").Value.ToString, rsHorario.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rsHorario.Fields("jue_ap1").Value()) = False AndAlso Format(DateTime.Parse(rsHorario.Fields("jue_ap1").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    inicio_dia = Format(DateTime.Parse(rsHorario.Fields("jue_ap1").Value().ToString), "HH:mm:ss")
                                End If

                                ' Validamos inicio y final dia con hora actual
                                If inicio_dia > final_dia Then
                                    'si hora actual esta menor a las 23:59
                                    Dim Fin As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Thursday overnight example, 21:00 to 05:00: at 21:00:00
                                    ' exactly, 21:00 < 21:00 fails, and 05:00 > 21:00 fails too,
                                    ' so the close-time test below treats the opening second
                                    ' itself as past the close.
                                    If (Hora_Actual <= Fin) And (inicio_dia < Hora_Actual) Then
                                        pasada_cierre = False
                                        Exit Try
                                    Else
                                        If (Hora_Actual <= Fin) And (final_dia > Hora_Actual) Then
                                            pasada_cierre = False
                                            Exit Try
                                        End If
                                    End If
                                End If
                                ' For the same span at 04:30, the earlier test has already left
                                ' with False. For a same-day span ending 16:00, 15:59 gives False.
                                If final_dia > Hora_Actual Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    'En alarma vencida
                                    If Not IsDBNull(rsHorario.Fields("activo2").Value) AndAlso rsHorario.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.6 - pasada_cierre - activo 1 - dia 4 - " & cuenta_m6 & " num_part: " & num_part_m6)
                        End Try

                        Try
                            ' The Friday (5) block uses the vie_ columns and ret_sal_vie.
                            If dia_semana = 5 Then  'Horarios activos 1
                                If IsDBNull(rsHorario.Fields("vie_ci1").Value()) = False AndAlso Format(DateTime.Parse(rsHorario.Fields("vie_ci1").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    'traer la ultima hora,  no importa si termina en otro dia
                                    final_dia = Format(DateTime.Parse(rsHorario.Fields("vie_ci1").Value().ToString), "HH:mm:ss")
                                    If IsDBNull(rsHorario.Fields("ret_sal_vie").Value()) = False And rsHorario.Fields("ret_sal_vie").Value().ToString <> "" AndAlso Format(DateTime.Parse(rsHorario.Fields("ret_sal_vie").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        final_dia = Format(DateTime.Parse(SumarHoras(rsHorario.Fields("vie_ci1").Value.ToString, rsHorario.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If


                                If IsDBNull(rsHorario.Fields("vie_ap1").Value()) = False AndAlso Format(DateTime.Parse(rsHorario.Fields("vie_ap1").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' If vie_ap1 is missing while vie_ci1 is set, inicio_dia stays
                                    ' at midnight and only the close-time test below applies.
                                    inicio_dia = Format(DateTime.Parse(rsHorario.Fields("vie_ap1").Value().ToString), "HH:mm:ss")
                                End If

                                ' Validamos inicio y final dia con hora actual
                                If inicio_dia > final_dia Then ' esto solo se cumple para cuando el horario inicia en un dia y termina en otro
                                    'si hora actual esta menor a las 23:59
                                    Dim Fin As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Friday overnight example, 18:00 to 02:00: at 19:00, after
                                    ' the opening, the result is False.
                                    If (Hora_Actual <= Fin) And (inicio_dia < Hora_Actual) Then
                                        pasada_cierre = False
                                        Exit Try
                                    Else
                                        If (Hora_Actual <= Fin) And (final_dia > Hora_Actual) Then
                                            pasada_cierre = False
                                            Exit Try
                                        End If
                                    End If
                                End If
                                ' With no usable vie_ci1, final_dia is still midnight, so this
                                ' test can never hold. Unless the overnight branch already left
                                ' with False, the path goes to overdue.
                                If final_dia > Hora_Actual Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    'en alarma vencida
                                    If Not IsDBNull(rsHorario.Fields("activo2").Value) AndAlso rsHorario.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.6 - pasada_cierre - activo 1 - dia 5 - " & cuenta_m6 & " num_part: " & num_part_m6)
                        End Try

                        Try
                            ' The Saturday (6) block uses the sab_ columns and ret_sal_sab.
                            If dia_semana = 6 Then  'Horarios activos 1
                                If IsDBNull(rsHorario.Fields("sab_ci1").Value()) = False AndAlso Format(DateTime.Parse(rsHorario.Fields("sab_ci1").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    'traer la ultima hora,  no importa si termina en otro dia
                                    final_dia = Format(DateTime.Parse(rsHorario.Fields("sab_ci1").Value().ToString), "HH:mm:ss")
                                    If IsDBNull(rsHorario.Fields("ret_sal_sab").Value()) = False And rsHorario.Fields("ret_sal_sab").Value().ToString <> "" AndAlso Format(DateTime.Parse(rsHorario.Fields("ret_sal_sab").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        final_dia = Format(DateTime.Parse(SumarHoras(rsHorario.Fields("sab_ci1").Value.ToString, rsHorario.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If


                                If IsDBNull(rsHorario.Fields("sab_ap1").Value()) = False AndAlso Format(DateTime.Parse(rsHorario.Fields("sab_ap1").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    inicio_dia = Format(DateTime.Parse(rsHorario.Fields("sab_ap1").Value().ToString), "HH:mm:ss")
                                End If

                                ' Validamos inicio y final dia con hora actual
                                If inicio_dia > final_dia Then ' esto solo se cumple para cuando el horario inicia en un dia y termina en otro
                                    'si hora actual esta menor a las 23:59
                                    Dim Fin As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Saturday overnight example, 20:00 to 03:00: at 00:30, 20:00
                                    ' < 00:30 fails, but the next test sees the 03:00 close still
                                    ' ahead and gives False.
                                    If (Hora_Actual <= Fin) And (inicio_dia < Hora_Actual) Then
                                        pasada_cierre = False
                                        Exit Try
                                    Else
                                        If (Hora_Actual <= Fin) And (final_dia > Hora_Actual) Then
                                            pasada_cierre = False
                                            Exit Try
                                        End If
                                    End If
                                End If
                                ' Saturday same-day example, 09:00 to 14:00: at 15:00 the close
                                ' has passed, and with shift 2 off the function returns True.
                                If final_dia > Hora_Actual Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    'en alarma vencida
                                    If Not IsDBNull(rsHorario.Fields("activo2").Value) AndAlso rsHorario.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.6 - pasada_cierre - activo 1 - dia 6 - " & cuenta_m6 & " num_part: " & num_part_m6)
                        End Try

                        Try
                            ' The Sunday (7) block uses the dom_ columns and ret_sal_dom. It is
                            ' the last shift-1 block, so a shift-1 result that did not return goes
                            ' straight to the shift-2 section.
                            If dia_semana = 7 Then  'Horarios activos 1
                                If IsDBNull(rsHorario.Fields("dom_ci1").Value()) = False AndAlso Format(DateTime.Parse(rsHorario.Fields("dom_ci1").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    'traer la ultima hora,  no importa si termina en otro dia
                                    final_dia = Format(DateTime.Parse(rsHorario.Fields("dom_ci1").Value().ToString), "HH:mm:ss")
                                    If IsDBNull(rsHorario.Fields("ret_sal_dom").Value()) = False And rsHorario.Fields("ret_sal_dom").Value().ToString <> "" AndAlso Format(DateTime.Parse(rsHorario.Fields("ret_sal_dom").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        final_dia = Format(DateTime.Parse(SumarHoras(rsHorario.Fields("dom_ci1").Value.ToString, rsHorario.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If


                                If IsDBNull(rsHorario.Fields("dom_ap1").Value()) = False AndAlso Format(DateTime.Parse(rsHorario.Fields("dom_ap1").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    inicio_dia = Format(DateTime.Parse(rsHorario.Fields("dom_ap1").Value().ToString), "HH:mm:ss")
                                End If

                                ' Validamos inicio y final dia con hora actual
                                If inicio_dia > final_dia Then ' esto solo se cumple para cuando el horario inicia en un dia y termina en otro
                                    'si hora actual esta menor a las 23:59
                                    Dim Fin As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Sunday overnight example, 22:00 to 01:00: at 12:00 neither
                                    ' test holds, and the close-time test reports overdue.
                                    If (Hora_Actual <= Fin) And (inicio_dia < Hora_Actual) Then
                                        pasada_cierre = False
                                        Exit Try
                                    Else
                                        If (Hora_Actual <= Fin) And (final_dia > Hora_Actual) Then
                                            pasada_cierre = False
                                            Exit Try
                                        End If
                                    End If
                                End If
                                If final_dia > Hora_Actual Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    'alarma vencida.
                                    If Not IsDBNull(rsHorario.Fields("activo2").Value) AndAlso rsHorario.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            ' As in every shift-1 block, the failure is logged and control
                            ' continues to the shift-2 section.
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.6 - pasada_cierre - activo 1 - dia 7 - " & cuenta_m6 & " num_part: " & num_part_m6)
                        End Try

                    End If 'END ACTIVO 1
                End If
                ' ACTIVO2
                If IsDBNull(rsHorario.Fields("activo2").Value()) = False Then
                    ' Shift 2 runs whenever activo2 is "True": when shift 1 was off, found the
                    ' account within hours, deferred, or failed. A False left by shift 1 can
                    ' therefore become True here. Unlike shift 1, each matching block returns
                    ' directly.
                    If rsHorario.Fields("activo2").Value().ToString = "True" Then
                        Try
                            ' Monday's second span reuses ret_sal_lun, the same adjustment column
                            ' as shift 1, applied to lun_ci2.
                            If dia_semana = 1 Then 'Horarios activos 2
                                ' If lun_ci2 is null or midnight, final_dia keeps whatever shift
                                ' 1's Monday block set; a 13:00 shift-1 close would then be the
                                ' close tested here.
                                If IsDBNull(rsHorario.Fields("lun_ci2").Value()) = False AndAlso Format(DateTime.Parse(rsHorario.Fields("lun_ci2").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    'traer la ultima hora,  no importa si termina en otro dia
                                    final_dia = Format(DateTime.Parse(rsHorario.Fields("lun_ci2").Value().ToString), "HH:mm:ss")
                                    If IsDBNull(rsHorario.Fields("ret_sal_lun").Value()) = False And rsHorario.Fields("ret_sal_lun").Value().ToString <> "" AndAlso Format(DateTime.Parse(rsHorario.Fields("ret_sal_lun").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        final_dia = Format(DateTime.Parse(SumarHoras(rsHorario.Fields("lun_ci2").Value.ToString, rsHorario.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                ' Likewise, a null or midnight lun_ap2 leaves inicio_dia at shift
                                ' 1's Monday opening, or at midnight if shift 1 set none.
                                If IsDBNull(rsHorario.Fields("lun_ap2").Value()) = False AndAlso Format(DateTime.Parse(rsHorario.Fields("lun_ap2").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    inicio_dia = Format(DateTime.Parse(rsHorario.Fields("lun_ap2").Value().ToString), "HH:mm:ss")
                                End If

                                ' Validamos inicio y final dia con hora actual
                                If inicio_dia > final_dia Then ' esto solo se cumple para cuando el horario inicia en un dia y termina en otro
                                    'si hora actual esta menor a las 23:59
                                    Dim Fin As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Every outcome in shift 2 ends the function, so no later
                                    ' block and no final False can change it. For example, a 22:00
                                    ' to 06:00 span at 23:00 returns False.
                                    If (Hora_Actual <= Fin) And (inicio_dia < Hora_Actual) Then
                                        pasada_cierre = False
                                        Exit Function
                                    Else
                                        If (Hora_Actual <= Fin) And (final_dia > Hora_Actual) Then
                                            pasada_cierre = False
                                            Exit Function
                                        End If
                                    End If
                                End If
                                ' Monday shift-2 example: 15:00 to 21:00 at 21:10 returns True,
                                ' whatever shift 1 concluded.
                                If final_dia > Hora_Actual Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    'debe ir en la funcion de evento sin senal
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            ' A failure here is logged, and because no later shift-2 block matches
                            ' Monday, the function reaches the final False.
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.6 - pasada_cierre - activo 2 - dia 1 - " & cuenta_m6 & " num_part: " & num_part_m6)
                        End Try
                        Try
                            ' Tuesday's second span uses the mar_ columns and shares ret_sal_mar
                            ' with shift 1.
                            If dia_semana = 2 Then 'HORARIOS ACTIVOS 2

                                If IsDBNull(rsHorario.Fields("mar_ci2").Value()) = False AndAlso Format(DateTime.Parse(rsHorario.Fields("mar_ci2").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    final_dia = Format(DateTime.Parse(rsHorario.Fields("mar_ci2").Value().ToString), "HH:mm:ss")
                                    If IsDBNull(rsHorario.Fields("ret_sal_mar").Value()) = False And rsHorario.Fields("ret_sal_mar").Value().ToString <> "" AndAlso Format(DateTime.Parse(rsHorario.Fields("ret_sal_mar").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        final_dia = Format(DateTime.Parse(SumarHoras(rsHorario.Fields("mar_ci2").Value.ToString, rsHorario.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss")

                                    End If

                                End If

                                If IsDBNull(rsHorario.Fields("mar_ap2").Value()) = False AndAlso Format(DateTime.Parse(rsHorario.Fields("mar_ap2").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    inicio_dia = Format(DateTime.Parse(rsHorario.Fields("mar_ap2").Value().ToString), "HH:mm:ss")
                                End If

                                ' Validamos inicio y final dia con hora actual
                                If inicio_dia > final_dia Then
                                    'Validamos si es 23:59
                                    Dim Fin As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Tuesday example, 21:00 to 05:00 at 04:00: the first test
                                    ' fails, the second sees 05:00 still ahead, and the function
                                    ' returns False.
                                    If (Hora_Actual <= Fin) And (inicio_dia < Hora_Actual) Then
                                        pasada_cierre = False
                                        Exit Function
                                    Else
                                        If (Hora_Actual <= Fin) And (final_dia > Hora_Actual) Then
                                            pasada_cierre = False
                                            Exit Function
                                        End If
                                    End If
                                End If
                                ' For a same-day span, only the close matters. For example, 14:00
                                ' to 20:00 at 20:00:00 returns True, because equality counts as
                                ' passed.
                                If final_dia > Hora_Actual Then
                                    'Pasada de cierre
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    'En alarma vencida
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.6 - pasada_cierre - activo 2 - dia 2 - " & cuenta_m6 & " num_part: " & num_part_m6)
                        End Try

                        Try
                            ' Wednesday's second span uses the mie_ columns and ret_sal_mie.
                            If dia_semana = 3 Then   'HORARIOS ACTIVOS 2
                                If IsDBNull(rsHorario.Fields("mie_ci2").Value()) = False AndAlso Format(DateTime.Parse(rsHorario.Fields("mie_ci2").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    'traer la ultima hora,  no importa si termina en otro dia
                                    final_dia = Format(DateTime.Parse(rsHorario.Fields("mie_ci2").Value().ToString), "HH:mm:ss")
                                    If IsDBNull(rsHorario.Fields("ret_sal_mie").Value()) = False And rsHorario.Fields("ret_sal_mie").Value().ToString <> "" AndAlso Format(DateTime.Parse(rsHorario.Fields("ret_sal_mie").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        final_dia = Format(DateTime.Parse(SumarHoras(rsHorario.Fields("mie_ci2").Value.ToString, rsHorario.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rsHorario.Fields("mie_ap2").Value()) = False AndAlso Format(DateTime.Parse(rsHorario.Fields("mie_ap2").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    inicio_dia = Format(DateTime.Parse(rsHorario.Fields("mie_ap2").Value().ToString), "HH:mm:ss")
                                End If

                                ' Validamos inicio y final dia con hora actual
                                If inicio_dia > final_dia Then ' esto solo se cumple para cuando el horario inicia en un dia y termina en otro
                                    'si hora actual esta menor a las 23:59
                                    Dim Fin As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Wednesday example, 19:00 to 01:00: at 20:00, after the
                                    ' opening, the function returns False; at 00:15 the next test
                                    ' sees 01:00 ahead.
                                    If (Hora_Actual <= Fin) And (inicio_dia < Hora_Actual) Then
                                        pasada_cierre = False
                                        Exit Function
                                    Else
                                        If (Hora_Actual <= Fin) And (final_dia > Hora_Actual) Then
                                            pasada_cierre = False
                                            Exit Function
                                        End If
                                    End If
                                End If
                                ' Wednesday example, 13:00 to 22:00 at 22:30, returns True.
                                If final_dia > Hora_Actual Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    'debe ir en la funcion de evento sin senal
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.6 - pasada_cierre - activo 2 - dia 3 - " & cuenta_m6 & " num_part: " & num_part_m6)
                        End Try

                        Try
                            ' Thursday's second span uses the jue_ columns and ret_sal_jue.
                            If dia_semana = 4 Then   'HORARIOS ACTIVOS 2
                                If IsDBNull(rsHorario.Fields("jue_ci2").Value()) = False AndAlso Format(DateTime.Parse(rsHorario.Fields("jue_ci2").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    'traer la ultima hora,  no importa si termina en otro dia
                                    final_dia = Format(DateTime.Parse(rsHorario.Fields("jue_ci2").Value().ToString), "HH:mm:ss")
                                    If IsDBNull(rsHorario.Fields("ret_sal_jue").Value()) = False And rsHorario.Fields("ret_sal_jue").Value().ToString <> "" AndAlso Format(DateTime.Parse(rsHorario.Fields("ret_sal_jue").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        final_dia = Format(DateTime.Parse(SumarHoras(rsHorario.Fields("jue_ci2").Value.ToString, rsHorario.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rsHorario.Fields("jue_ap2").Value()) = False AndAlso Format(DateTime.Parse(rsHorario.Fields("jue_ap2").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    inicio_dia = Format(DateTime.Parse(rsHorario.Fields("jue_ap2").Value().ToString), "HH:mm:ss")
                                End If

                                ' Validamos inicio y final dia con hora actual
                                If inicio_dia > final_dia Then ' esto solo se cumple para cuando el horario inicia en un dia y termina en otro
                                    'si hora actual esta menor a las 23:59
                                    Dim Fin As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Thursday example, 17:00 to 02:00 at 16:00: both overnight
                                    ' tests fail, and the close-time test below returns True.
                                    If (Hora_Actual <= Fin) And (inicio_dia < Hora_Actual) Then
                                        pasada_cierre = False
                                        Exit Function
                                    Else
                                        If (Hora_Actual <= Fin) And (final_dia > Hora_Actual) Then
                                            pasada_cierre = False
                                            Exit Function
                                        End If
                                    End If
                                End If
                                ' Before the opening on a same-day span, e.g. 10:00 to 16:00 at
                                ' 09:00, the close is ahead and the result is False.
                                If final_dia > Hora_Actual Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    'debe ir en la funcion de evento sin senal
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.6 - pasada_cierre - activo 2 - dia 4 - " & cuenta_m6 & " num_part: " & num_part_m6)
                        End Try

                        Try
                            ' Friday's second span uses the vie_ columns and ret_sal_vie.
                            If dia_semana = 5 Then   'HORARIOS ACTIVOS 2
                                If IsDBNull(rsHorario.Fields("vie_ci2").Value()) = False AndAlso Format(DateTime.Parse(rsHorario.Fields("vie_ci2").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    'traer la ultima hora,  no importa si termina en otro dia
                                    final_dia = Format(DateTime.Parse(rsHorario.Fields("vie_ci2").Value().ToString), "HH:mm:ss")
                                    If IsDBNull(rsHorario.Fields("ret_sal_vie").Value()) = False And rsHorario.Fields("ret_sal_vie").Value().ToString <> "" AndAlso Format(DateTime.Parse(rsHorario.Fields("ret_sal_vie").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        final_dia = Format(DateTime.Parse(SumarHoras(rsHorario.Fields("vie_ci2").Value.ToString, rsHorario.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rsHorario.Fields("vie_ap2").Value()) = False AndAlso Format(DateTime.Parse(rsHorario.Fields("vie_ap2").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    inicio_dia = Format(DateTime.Parse(rsHorario.Fields("vie_ap2").Value().ToString), "HH:mm:ss")
                                End If

                                ' Validamos inicio y final dia con hora actual
                                If inicio_dia > final_dia Then ' esto solo se cumple para cuando el horario inicia en un dia y termina en otro
                                    'si hora actual esta menor a las 23:59
                                    Dim Fin As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' When vie_ap2 and vie_ci2 are both null or midnight and shift
                                    ' 1 set neither time, both are midnight. The overnight branch
                                    ' is then skipped, and the close-time test below returns True
                                    ' at any hour.
                                    If (Hora_Actual <= Fin) And (inicio_dia < Hora_Actual) Then
                                        pasada_cierre = False
                                        Exit Function
                                    Else
                                        If (Hora_Actual <= Fin) And (final_dia > Hora_Actual) Then
                                            pasada_cierre = False
                                            Exit Function
                                        End If
                                    End If
                                End If
                                ' Friday example, close 23:00: 22:59:59 returns False, and
                                ' 23:00:00 returns True.
                                If final_dia > Hora_Actual Then
                                    'Pasada de cierre
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    'En alarma vencida
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.6 - pasada_cierre - activo 2 - dia 5 - " & cuenta_m6 & " num_part: " & num_part_m6)
                        End Try
                        Try
                            ' Saturday's second span uses the sab_ columns and ret_sal_sab.
                            If dia_semana = 6 Then
                                'HORARIOS ACTIVOS 2
                                If IsDBNull(rsHorario.Fields("sab_ci2").Value()) = False AndAlso Format(DateTime.Parse(rsHorario.Fields("sab_ci2").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    'traer la ultima hora,  no importa si termina en otro dia
                                    final_dia = Format(DateTime.Parse(rsHorario.Fields("sab_ci2").Value().ToString), "HH:mm:ss")
                                    If IsDBNull(rsHorario.Fields("ret_sal_sab").Value()) = False And rsHorario.Fields("ret_sal_sab").Value().ToString <> "" AndAlso Format(DateTime.Parse(rsHorario.Fields("ret_sal_sab").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        final_dia = Format(DateTime.Parse(SumarHoras(rsHorario.Fields("sab_ci2").Value.ToString, rsHorario.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rsHorario.Fields("sab_ap2").Value()) = False AndAlso Format(DateTime.Parse(rsHorario.Fields("sab_ap2").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    inicio_dia = Format(DateTime.Parse(rsHorario.Fields("sab_ap2").Value().ToString), "HH:mm:ss")
                                End If

                                ' Validamos inicio y final dia con hora actual
                                If inicio_dia > final_dia Then ' esto solo se cumple para cuando el horario inicia en un dia y termina en otro
                                    'si hora actual esta menor a las 23:59
                                    Dim Fin As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Saturday example, 22:00 to 04:00 at 03:59: the first test
                                    ' fails, and the second returns False.
                                    If (Hora_Actual <= Fin) And (inicio_dia < Hora_Actual) Then
                                        pasada_cierre = False
                                        Exit Function
                                    Else
                                        If (Hora_Actual <= Fin) And (final_dia > Hora_Actual) Then
                                            pasada_cierre = False
                                            Exit Function
                                        End If
                                    End If
                                End If
                                ' Saturday example, 08:00 to 12:00 at 12:30, returns True. When
                                ' shift 1 deferred, this is the only place a Saturday True can
                                ' come from.
                                If final_dia > Hora_Actual Then
                                    'Pasada de cierre
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    'En alarma vencida
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.6 - pasada_cierre - activo 2 - dia 6 - " & cuenta_m6 & " num_part: " & num_part_m6)
                        End Try

                        Try
                            ' Sunday's second span uses the dom_ columns and ret_sal_dom. It is
                            ' the last block before the function's closing steps.
                            If dia_semana = 7 Then
                                'HORARIOS ACTIVOS 2
                                If IsDBNull(rsHorario.Fields("dom_ci2").Value()) = False AndAlso Format(DateTime.Parse(rsHorario.Fields("dom_ci2").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    'traer la ultima hora,  no importa si termina en otro dia
                                    final_dia = Format(DateTime.Parse(rsHorario.Fields("dom_ci2").Value().ToString), "HH:mm:ss")
                                    If IsDBNull(rsHorario.Fields("ret_sal_dom").Value()) = False And rsHorario.Fields("ret_sal_dom").Value().ToString <> "" AndAlso Format(DateTime.Parse(rsHorario.Fields("ret_sal_dom").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        final_dia = Format(DateTime.Parse(SumarHoras(rsHorario.Fields("dom_ci2").Value.ToString, rsHorario.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If


                                If IsDBNull(rsHorario.Fields("dom_ap2").Value()) = False AndAlso Format(DateTime.Parse(rsHorario.Fields("dom_ap2").Value().ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    inicio_dia = Format(DateTime.Parse(rsHorario.Fields("dom_ap2").Value().ToString), "HH:mm:ss")
                                End If

                                ' Validamos inicio y final dia con hora actual
                                If inicio_dia > final_dia Then ' esto solo se cumple para cuando el horario inicia en un dia y termina en otro
                                    'si hora actual esta menor a las 23:59
                                    Dim Fin As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Sunday example, 21:00 to 03:00 at 21:30, returns False.
                                    If (Hora_Actual <= Fin) And (inicio_dia < Hora_Actual) Then
                                        pasada_cierre = False
                                        Exit Function
                                    Else
                                        If (Hora_Actual <= Fin) And (final_dia > Hora_Actual) Then
                                            pasada_cierre = False
                                            Exit Function
                                        End If
                                    End If
                                End If
                                ' Sunday example, 07:00 to 13:00 at 13:00:01, returns True.
                                If final_dia > Hora_Actual Then
                                    'Pasada de cierre
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    'En alarma vencida
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            ' A failure in Sunday's second span falls out of the section, and the
                            ' function returns False.
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.6 - pasada_cierre - activo 2 - dia 7     - " & cuenta_m6 & " num_part: " & num_part_m6)
                        End Try
                    End If 'END ACTIVO 2
                End If
            End If 'END EOF rsHorario.EOF = False
            ' Reached only when no shift block returned: there was no row, no shift was active,
            ' shift 1 found no overdue alarm and shift 2 was off, or today's block failed in the
            ' shift that would decide. Closing here sets State to closed, so the Finally does not
            ' close again.
            rsHorario.Close()
            ' Every fall-through path described above ends with False.
            pasada_cierre = False
        Catch ex As Exception
            ' Catches failures outside the per-day blocks, such as a failed Open or a missing
            ' activo1 or activo2 column. The result stays False, because True is never set without
            ' returning.
            Err.Clear()
            If (rsHorario Is Nothing) = False Then
                ' A State greater than zero means the recordset is open. If Open itself failed, it
                ' is still closed and nothing is closed here.
                If (rsHorario.State > 0) Then
                    rsHorario.Filter = ""
                    rsHorario.Close()
                End If
                ' Setting the variable to Nothing makes the Finally skip its own close check.
                rsHorario = Nothing
            End If
            ' Two entries are logged for the same message: the first with the account and
            ' partition, the second with only the module and function label.
            errors_log(ex.Message(), "Servicio Eventos - Module2.6 - Pasada Cierre -  -  Cuenta - " & cuenta_m6 & " num_part - " & num_part_m6)
            errors_log(ex.Message(), "Servicio Eventos - Module2.6 - pasada_cierre")
        Finally
            ' Runs on every exit, including each Exit Function inside the shift blocks, and closes
            ' the recordset only if it is still open. After the paths above, that is the case for
            ' an early return from a shift block.
            If Not rsHorario Is Nothing AndAlso rsHorario.State > 0 Then rsHorario.Close()
        End Try
    End Function

End Module
