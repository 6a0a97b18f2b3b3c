' Decides, for one account and partition, whether the current local time of day has reached the
' start time stored for today in the horario table and, when a later end time is stored, has not
' gone past it. A single ADO recordset row feeds two passes of seven weekday blocks, shift 1 and
' then shift 2. Only the block whose number equals today's weekday does any work. Both passes
' share hora_ini, hora_fin and one clock reading, so shift 2 inherits from shift 1 any time it
' leaves unset. Each block has its own Try, which logs through errors_log and lets evaluation
' continue, while the outer Finally closes the recordset on the early returns.
Partial Module Module2_9


    ''' <summary>
    ''' Reads the horario row for the account and partition and decides for today's weekday. It uses
    ''' the _ci and _ap times of the shifts flagged by activo1 and activo2, plus that day's ret_sal
    ''' tolerance. Shift 1 is checked before shift 2; which of their results is final is noted at
    ''' each exit.
    ''' </summary>
    Private Function pasada_cierre(ByVal cuenta_m9 As String, ByVal num_part_m9 As String) As Boolean
        ' hora_ini holds the _ci time, moved by the tolerance when one is set, and hora_fin holds
        ' the _ap time. Both are shared by shift 1 and shift 2.
        Dim hora_ini As DateTime
        Dim hora_fin As DateTime
        ' Read once from the clock and never reassigned, so all fourteen day blocks compare
        ' against the same instant even if the call runs slowly.
        Dim hora_actual As DateTime

        ' Created before the outer Try so that the Catch and the Finally can both test it. It
        ' stays closed until Open runs, and its State decides whether the cleanup code calls
        ' Close.
        Dim rs9 As New ADODB.Recordset
        ' Picks which day block runs in each shift. The value is computed once, so at most one of
        ' the seven blocks per shift matches in a call.
        Dim dia_actual As Integer

        ' False is the result on every path that does not explicitly set True: no schedule row, no
        ' active shift, the time not yet reached, or an error.
        pasada_cierre = False

        ' The outer Try spans the clock reading, the query and both shifts. Its Finally also runs
        ' on every Exit Function inside the day blocks, which is how rs9 gets closed on those
        ' returns.
        Try

            ' With Monday as the first day, Weekday returns 1 for Monday through 7 for Sunday.
            ' These match the lun, mar, mie, jue, vie, sab and dom column prefixes tested as
            ' dia_actual 1 to 7.
            dia_actual = Weekday(Now, FirstDayOfWeek.Monday)

            Dim utc_var As DateTime
            utc_var = Now
            ' The round trip through UTC yields local time again, and only the time of day is kept
            ' below.
            utc_var = utc_var.ToUniversalTime

            ' Format reduces the time to an "HH:mm:ss" string, and assigning that string back to a
            ' DateTime gives it no date of its own. So hora_actual, hora_ini and hora_fin share
            ' the same date part and compare purely as times of day, to the second.
            hora_actual = Format(utc_var.ToLocalTime, "HH:mm:ss")

            ' Quotes in both arguments are doubled before they go into the SQL literals. Only the
            ' first matching row is read, and any further row for the same account and partition
            ' is ignored.
            rs9.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m9, "'", "''") & "' and num_part = '" & Replace(num_part_m9, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' With no schedule row, every block is skipped and the result is False.
            If rs9.EOF = False Then

                ' A null activo1 is treated the same as an inactive shift 1: none of the shift 1
                ' blocks runs, and control goes straight to the activo2 test.
                If IsDBNull(rs9.Fields("activo1").Value) = False Then
                    ' Only a value whose text is exactly "True" enables the shift, which is what a
                    ' Boolean column produces. A numeric 1, for instance, leaves the shift
                    ' skipped.
                    If rs9.Fields("activo1").Value.ToString = "True" Then

                        ' Every day block is wrapped in its own Try. An unparseable Monday value
                        ' is caught and logged here instead of reaching the outer Catch, which
                        ' would end the whole call.
                        Try

                            ' On any other weekday this test fails, nothing in the block runs, and
                            ' control drops to Tuesday's Try.
                            If dia_actual = 1 Then

                                ' A stored 00:00:00 counts as no time set, and hora_ini keeps its
                                ' previous value, midnight by default. With hora_fin also at
                                ' midnight, any time of day then yields True.
                                If IsDBNull(rs9.Fields("lun_ci1").Value) = False AndAlso Format(DateTime.Parse(rs9.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Format returns a String, and the implicit conversion back to
                                    ' DateTime relies on Option Strict Off. Any date part the
                                    ' stored value carried is dropped, so a value holding 07:30:00
                                    ' on some date becomes plain 07:30:00.
                                    hora_ini = Format(DateTime.Parse(rs9.Fields("lun_ci1").Value.ToString), "HH:mm:ss")

                                    ' The tolerance column carries no shift number, so shifts 1
                                    ' and 2 of the same day share it. When it is non-empty and not
                                    ' 00:00:00, the SumarHoras result for the shift time and the
                                    ' tolerance replaces hora_ini. That result is the point from
                                    ' which True can be returned.
                                    If IsDBNull(rs9.Fields("ret_sal_lun").Value) = False And rs9.Fields("ret_sal_lun").Value.ToString <> "" AndAlso Format(DateTime.Parse(rs9.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' SumarHoras receives the raw column text of both values,
                                        ' and Date.Parse must accept the string it returns. If it
                                        ' cannot, the exception goes to the Dia 1 Catch, with
                                        ' hora_ini still holding the unshifted lun_ci1 time set
                                        ' just above.
                                        hora_ini = Format(Date.Parse(SumarHoras(rs9.Fields("lun_ci1").Value.ToString, rs9.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                ' As with the _ci time, 00:00:00 means unset. hora_fin then keeps
                                ' its previous value, midnight by default, which makes hora_fin >
                                ' hora_ini false and skips the range checks.
                                If IsDBNull(rs9.Fields("lun_ap1").Value) = False AndAlso Format(DateTime.Parse(rs9.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' A lun_ap1 of 18:30:00 gives hora_fin 18:30:00. A null
                                    ' lun_ap1 is skipped by IsDBNull before any parse, so only a
                                    ' non-null value that DateTime.Parse rejects can throw here.
                                    hora_fin = Format(DateTime.Parse(rs9.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                ' When hora_fin is later than hora_ini, the result is True only
                                ' while hora_ini <= now <= hora_fin. With 08:00 and 20:00, for
                                ' example, 07:59:59 and 20:00:01 give False, while 12:00:00 and
                                ' 20:00:00 give True.
                                If hora_fin > hora_ini Then

                                    ' Now is formatted to whole seconds, so this bound holds at
                                    ' every second, 23:59:59 itself included.
                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_fin < hora_actual Then
                                        ' This assignment only repeats the default. Whether the
                                        ' call finally returns False depends on shift 2, which
                                        ' still runs after the Exit Try.
                                        pasada_cierre = False
                                        ' Exit Try leaves only this day's block, so a False from
                                        ' shift 1 is not final. The remaining day blocks fail
                                        ' their day test, and shift 2 is still evaluated and can
                                        ' still return True.
                                        Exit Try
                                    End If

                                    ' Inside the hora_fin > hora_ini branch, this catches a time
                                    ' before the window opens, for example 06:45:00 against an
                                    ' 08:00:00 start. The hora_ini test after the End If applies
                                    ' the same condition, so both paths give the same answer.
                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_ini > hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If

                                End If

                                ' This is reached directly when hora_fin is not later than
                                ' hora_ini, for example when hora_fin is still midnight or the
                                ' window spans midnight. The result is then True from hora_ini to
                                ' the end of the day and False after midnight. With hora_ini 22:00
                                ' and hora_fin 06:00, 23:30 gives True and 02:00 gives False.
                                If hora_ini > hora_actual Then
                                    ' As in the checks above, Exit Try keeps the result False and
                                    ' lets the activo2 block have the last word.
                                    pasada_cierre = False
                                    Exit Try
                                End If

                                ' A True from shift 1 ends the function at once when shift 2 is not
                                ' active; with shift 2 active, shift 2 gives the answer.
                                If Not IsDBNull(rs9.Fields("activo2").Value) AndAlso rs9.Fields("activo2").Value.ToString = "True" Then Exit Try
                                ' Reaching this point means now is at or after hora_ini and, if
                                ' hora_fin is the later of the two, not after hora_fin.
                                pasada_cierre = True
                                ' Exit Function from inside the Try still runs the outer Finally,
                                ' which closes rs9 because it is open at this point.
                                Exit Function

                            End If

                        Catch ex As Exception
                            ' An error here is logged with the shift and the day, and evaluation
                            ' carries on. The other day blocks do not match, so control moves on
                            ' to shift 2 or to the final False.
                            Err.Clear()
                            ' The log context carries the shift, the day number, the account and
                            ' the partition, which is the only record of which column set failed.
                            errors_log(ex.Message, "Servicio Eventos - Module2.9 - Pasada Cierre - Activo 1 -  Dia 1 -  Cuenta - " & cuenta_m9 & " num_part - " & num_part_m9)
                        End Try

                        ' Tuesday repeats Monday's steps on the mar_ columns and ret_sal_mar, and
                        ' logs under Dia 2.
                        Try

                            If dia_actual = 2 Then

                                ' An unparseable mar_ci1 throws inside this condition before
                                ' hora_ini changes. hora_ini keeps its midnight default, and the
                                ' error goes to the Dia 2 Catch.
                                If IsDBNull(rs9.Fields("mar_ci1").Value) = False AndAlso Format(DateTime.Parse(rs9.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ini = Format(DateTime.Parse(rs9.Fields("mar_ci1").Value.ToString), "HH:mm:ss")

                                    ' Same rule as the other days: an empty or 00:00:00 tolerance
                                    ' leaves hora_ini at the plain mar_ci1 time.
                                    If IsDBNull(rs9.Fields("ret_sal_mar").Value) = False And rs9.Fields("ret_sal_mar").Value.ToString <> "" Then
                                        Dim xxx As String
                                        xxx = Format(Date.Parse(rs9.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss")

                                        ' With mar_ci1 07:00:00 and ret_sal_mar 00:00:00, this
                                        ' test fails and hora_ini stays 07:00:00. Any other
                                        ' parseable tolerance hands hora_ini to SumarHoras.
                                        If Format(Date.Parse(rs9.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ini = Format(Date.Parse(SumarHoras(rs9.Fields("mar_ci1").Value.ToString, rs9.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' The closing time is read even when mar_ci1 was unset. With
                                ' mar_ci1 at 00:00:00 and mar_ap1 at 18:00:00, hora_ini stays at
                                ' midnight and hora_fin is later, so the result is True from
                                ' 00:00:00 through 18:00:00.
                                If IsDBNull(rs9.Fields("mar_ap1").Value) = False AndAlso Format(DateTime.Parse(rs9.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = Format(DateTime.Parse(rs9.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                ' Worked case: mar_ci1 09:00:00, mar_ap1 17:00:00, no tolerance
                                ' and shift 2 inactive. At 17:00:00 neither test below fires and
                                ' the call returns True. At 17:00:01 the first test fires, and
                                ' Exit Try leaves the result False.
                                If hora_fin > hora_ini Then

                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_fin < hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If

                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_ini > hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If

                                End If

                                ' When both stored times are equal, such as 12:00:00 and 12:00:00,
                                ' hora_fin is not later, so only this test applies and the result
                                ' is True from 12:00:00 until midnight.
                                If hora_ini > hora_actual Then
                                    pasada_cierre = False
                                    Exit Try
                                End If

                                ' A null activo2 counts as inactive here, so Tuesday's True is
                                ' returned at once. Only the text True hands the decision to shift
                                ' 2.
                                If Not IsDBNull(rs9.Fields("activo2").Value) AndAlso rs9.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function

                            End If

                        Catch ex As Exception
                            Err.Clear()
                            ' Days 1 and 2 use the "Pasada Cierre ... Cuenta -" wording, while
                            ' days 3 to 7 log as "pasada_cierre ... num_part:". A search of the
                            ' error log has to allow for both.
                            errors_log(ex.Message, "Servicio Eventos - Module2.9 - Pasada Cierre - Activo 1 -  Dia 2 -  Cuenta - " & cuenta_m9 & " num_part - " & num_part_m9)
                        End Try

                        Try

                            ' Wednesday, dia_actual 3, uses the mie_ columns and ret_sal_mie.
                            If dia_actual = 3 Then
                                If IsDBNull(rs9.Fields("mie_ci1").Value) = False AndAlso Format(DateTime.Parse(rs9.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ini = Format(DateTime.Parse(rs9.Fields("mie_ci1").Value.ToString), "HH:mm:ss")

                                    ' The tolerance condition groups left to right as (IsDBNull
                                    ' test And non-empty test) AndAlso the parse. A null value
                                    ' turns into an empty string through ToString, so the first
                                    ' part is False and the parse is skipped.
                                    If IsDBNull(rs9.Fields("ret_sal_mie").Value) = False And rs9.Fields("ret_sal_mie").Value.ToString <> "" AndAlso Format(DateTime.Parse(rs9.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_ini = Format(Date.Parse(SumarHoras(rs9.Fields("mie_ci1").Value.ToString, rs9.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                ' An unparseable mie_ap1 throws after hora_ini is already set. The
                                ' Dia 3 Catch logs it, and the shift 2 Wednesday block, if active,
                                ' starts from that hora_ini.
                                If IsDBNull(rs9.Fields("mie_ap1").Value) = False AndAlso Format(DateTime.Parse(rs9.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = Format(DateTime.Parse(rs9.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                ' Whatever time SumarHoras returns for mie_ci1 and ret_sal_mie
                                ' becomes the lower bound here, while mie_ap1 remains the upper
                                ' bound unchanged.
                                If hora_fin > hora_ini Then

                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_fin < hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If

                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_ini > hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If

                                End If

                                ' Because hora_actual holds whole seconds, a start of 23:00:00 is
                                ' met exactly at 23:00:00, and 22:59:59 still gives False here.
                                If hora_ini > hora_actual Then
                                    pasada_cierre = False
                                    Exit Try
                                End If

                                If Not IsDBNull(rs9.Fields("activo2").Value) AndAlso rs9.Fields("activo2").Value.ToString = "True" Then Exit Try
                                ' Like every True from shift 1, this is set only after activo2 has
                                ' been checked and found not to read True.
                                pasada_cierre = True
                                Exit Function

                            End If

                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_cierre - activo 1 - dia 3 - " & cuenta_m9 & " num_part: " & num_part_m9)
                        End Try

                        Try

                            ' Thursday, dia_actual 4, reads jue_ci1, jue_ap1 and ret_sal_jue.
                            If dia_actual = 4 Then
                                If IsDBNull(rs9.Fields("jue_ci1").Value) = False AndAlso Format(DateTime.Parse(rs9.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ini = Format(DateTime.Parse(rs9.Fields("jue_ci1").Value.ToString), "HH:mm:ss")

                                    ' A tolerance that holds text with no time in it fails the
                                    ' DateTime.Parse in this condition. The Dia 4 Catch then logs
                                    ' the message with the account and partition.
                                    If IsDBNull(rs9.Fields("ret_sal_jue").Value) = False And rs9.Fields("ret_sal_jue").Value.ToString <> "" AndAlso Format(DateTime.Parse(rs9.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_ini = Format(Date.Parse(SumarHoras(rs9.Fields("jue_ci1").Value.ToString, rs9.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If

                                If IsDBNull(rs9.Fields("jue_ap1").Value) = False AndAlso Format(DateTime.Parse(rs9.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = Format(DateTime.Parse(rs9.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                If hora_fin > hora_ini Then

                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_fin < hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If

                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_ini > hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If

                                End If

                                If hora_ini > hora_actual Then
                                    pasada_cierre = False
                                    Exit Try
                                End If

                                If Not IsDBNull(rs9.Fields("activo2").Value) AndAlso rs9.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function

                            End If

                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_cierre - activo 1 - dia 4 - " & cuenta_m9 & " num_part: " & num_part_m9)
                        End Try

                        Try

                            ' Friday, dia_actual 5, uses vie_ci1, vie_ap1 and ret_sal_vie.
                            If dia_actual = 5 Then
                                If IsDBNull(rs9.Fields("vie_ci1").Value) = False AndAlso Format(DateTime.Parse(rs9.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ini = Format(DateTime.Parse(rs9.Fields("vie_ci1").Value.ToString), "HH:mm:ss")

                                    ' The tolerance sits inside the vie_ci1 branch, so it is
                                    ' applied only when vie_ci1 itself was set. A tolerance with
                                    ' no start time leaves hora_ini untouched.
                                    If IsDBNull(rs9.Fields("ret_sal_vie").Value) = False And rs9.Fields("ret_sal_vie").Value.ToString <> "" AndAlso Format(DateTime.Parse(rs9.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_ini = Format(Date.Parse(SumarHoras(rs9.Fields("vie_ci1").Value.ToString, rs9.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If

                                If IsDBNull(rs9.Fields("vie_ap1").Value) = False AndAlso Format(DateTime.Parse(rs9.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = Format(DateTime.Parse(rs9.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                ' Worked Friday case: vie_ci1 14:00:00 and vie_ap1 22:00:00, with
                                ' no tolerance. At 13:59:59 the second test below gives False. At
                                ' 22:00:00 neither fires, and True follows if shift 2 is inactive.
                                ' At 22:00:01 the first test gives False.
                                If hora_fin > hora_ini Then

                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_fin < hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If

                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_ini > hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If

                                End If

                                If hora_ini > hora_actual Then
                                    pasada_cierre = False
                                    Exit Try
                                End If

                                If Not IsDBNull(rs9.Fields("activo2").Value) AndAlso rs9.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If

                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_cierre - activo 1 - dia 5 - " & cuenta_m9 & " num_part: " & num_part_m9)
                        End Try

                        Try

                            ' Saturday, dia_actual 6, reads the sab_ columns and ret_sal_sab.
                            If dia_actual = 6 Then
                                If IsDBNull(rs9.Fields("sab_ci1").Value) = False AndAlso Format(DateTime.Parse(rs9.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ini = Format(DateTime.Parse(rs9.Fields("sab_ci1").Value.ToString), "HH:mm:ss")

                                    If IsDBNull(rs9.Fields("ret_sal_sab").Value) = False And rs9.Fields("ret_sal_sab").Value.ToString <> "" AndAlso Format(DateTime.Parse(rs9.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_ini = Format(Date.Parse(SumarHoras(rs9.Fields("sab_ci1").Value.ToString, rs9.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If

                                If IsDBNull(rs9.Fields("sab_ap1").Value) = False AndAlso Format(DateTime.Parse(rs9.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = Format(DateTime.Parse(rs9.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                ' If the tolerance moves hora_ini to a time later than sab_ap1,
                                ' hora_fin is no longer later. This branch is then skipped, and
                                ' only the start test below applies.
                                If hora_fin > hora_ini Then

                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_fin < hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If

                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_ini > hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If

                                End If

                                If hora_ini > hora_actual Then
                                    pasada_cierre = False
                                    Exit Try
                                End If

                                If Not IsDBNull(rs9.Fields("activo2").Value) AndAlso rs9.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If

                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_cierre - activo 1 - dia 6 - " & cuenta_m9 & " num_part: " & num_part_m9)
                        End Try

                        Try

                            ' Sunday is 7 only because Weekday was told that weeks start on
                            ' Monday. With a Sunday start, this block would run on Saturdays.
                            If dia_actual = 7 Then

                                If IsDBNull(rs9.Fields("dom_ci1").Value) = False AndAlso Format(DateTime.Parse(rs9.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ini = Format(DateTime.Parse(rs9.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs9.Fields("ret_sal_dom").Value) = False And rs9.Fields("ret_sal_dom").Value.ToString <> "" AndAlso Format(DateTime.Parse(rs9.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_ini = Format(Date.Parse(SumarHoras(rs9.Fields("dom_ci1").Value.ToString, rs9.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                If IsDBNull(rs9.Fields("dom_ap1").Value) = False AndAlso Format(DateTime.Parse(rs9.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = Format(DateTime.Parse(rs9.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                If hora_fin > hora_ini Then

                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_fin < hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If

                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_ini > hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If

                                End If

                                If hora_ini > hora_actual Then
                                    pasada_cierre = False
                                    Exit Try
                                End If

                                If Not IsDBNull(rs9.Fields("activo2").Value) AndAlso rs9.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If

                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_cierre - activo 1 - dia 7 - " & cuenta_m9 & " num_part: " & num_part_m9)
                        End Try

                    End If
                End If

                ' Shift 2 is reached only when shift 1 is inactive, returned False through Exit
                ' Try, found True with shift 2 active, or raised an error; any other True from
                ' shift 1 has already returned.
                If IsDBNull(rs9.Fields("activo2").Value) = False Then
                    ' When activo2 is null or any text other than True, the function goes straight
                    ' to the closing False, including the case where shift 1 returned False
                    ' through Exit Try.
                    If rs9.Fields("activo2").Value.ToString = "True" Then

                        ' Shift 2's blocks read the same columns with suffix 2 and the same
                        ' ret_sal_ tolerance, and log under Activo 2.
                        Try

                            If dia_actual = 1 Then
                                ' hora_ini and hora_fin are not reset between the two shifts. A
                                ' shift 2 time of 00:00:00 therefore leaves in place the value set
                                ' by shift 1 for the same day, or DateTime's default midnight if
                                ' shift 1 set nothing.
                                If IsDBNull(rs9.Fields("lun_ci2").Value) = False AndAlso Format(DateTime.Parse(rs9.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Worked case for carried values on Monday: lun_ci1 08:00:00,
                                    ' lun_ap1 12:00:00, lun_ci2 00:00:00, lun_ap2 20:00:00, no
                                    ' tolerance. Shift 1 sets 08:00:00 to 12:00:00, shift 2 only
                                    ' replaces hora_fin, and shift 2 therefore tests 08:00:00 to
                                    ' 20:00:00.
                                    hora_ini = Format(DateTime.Parse(rs9.Fields("lun_ci2").Value.ToString), "HH:mm:ss")

                                    If IsDBNull(rs9.Fields("ret_sal_lun").Value) = False And rs9.Fields("ret_sal_lun").Value.ToString <> "" AndAlso Format(DateTime.Parse(rs9.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_ini = Format(Date.Parse(SumarHoras(rs9.Fields("lun_ci2").Value.ToString, rs9.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                If IsDBNull(rs9.Fields("lun_ap2").Value) = False AndAlso Format(DateTime.Parse(rs9.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = Format(DateTime.Parse(rs9.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                ' For a split day with lun_ci1 08:00:00 to lun_ap1 12:00:00 and
                                ' lun_ci2 14:00:00 to lun_ap2 18:00:00, only the second window is
                                ' tested here. At 10:00:00, shift 1's True was set aside, and the
                                ' start check below gives False.
                                If hora_fin > hora_ini Then

                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_fin < hora_actual Then
                                        pasada_cierre = False
                                        ' Shift 2 leaves with Exit Function, so its False is final
                                        ' and nothing after this block runs. Shift 1, by contrast,
                                        ' ends the function only when it returns True with shift 2 inactive.
                                        Exit Function
                                    End If

                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_ini > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If

                                End If

                                ' Reached without the range checks when hora_fin is not later than
                                ' hora_ini. A False here is returned at once.
                                If hora_ini > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                End If

                                ' True is set only after the start test passed, and no other flag
                                ' is consulted before returning it.
                                pasada_cierre = True
                                Exit Function

                            End If

                        Catch ex As Exception
                            ' An error in a shift 2 block is logged, and the function then ends
                            ' with the final False below, because no later block matches today.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_cierre - activo 2 - dia 1 - " & cuenta_m9 & " num_part: " & num_part_m9)
                        End Try

                        Try

                            ' Tuesday's shift 2 block reads mar_ci2, mar_ap2 and ret_sal_mar.
                            If dia_actual = 2 Then
                                If IsDBNull(rs9.Fields("mar_ci2").Value) = False AndAlso Format(DateTime.Parse(rs9.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    hora_ini = Format(DateTime.Parse(rs9.Fields("mar_ci2").Value.ToString), "HH:mm:ss")

                                    ' The tolerance test here is one combined condition rather
                                    ' than the nested form in Tuesday's shift 1 block. Both apply
                                    ' ret_sal_mar only when it is non-null, non-empty and not
                                    ' 00:00:00.
                                    If IsDBNull(rs9.Fields("ret_sal_mar").Value) = False And rs9.Fields("ret_sal_mar").Value.ToString <> "" AndAlso Format(DateTime.Parse(rs9.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_ini = Format(Date.Parse(SumarHoras(rs9.Fields("mar_ci2").Value.ToString, rs9.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                If IsDBNull(rs9.Fields("mar_ap2").Value) = False AndAlso Format(DateTime.Parse(rs9.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' If mar_ap2 is 00:00:00 or null, hora_fin keeps the value
                                    ' shift 1 read from mar_ap1, or midnight when nothing set it.
                                    hora_fin = Format(DateTime.Parse(rs9.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If hora_fin > hora_ini Then

                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_fin < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If

                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_ini > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If

                                End If

                                If hora_ini > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                End If

                                pasada_cierre = True
                                Exit Function

                            End If

                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_cierre - activo 2 - dia 2 - " & cuenta_m9 & " num_part: " & num_part_m9)
                        End Try

                        Try

                            ' Wednesday's shift 2 block uses mie_ci2, mie_ap2 and ret_sal_mie.
                            If dia_actual = 3 Then
                                If IsDBNull(rs9.Fields("mie_ci2").Value) = False AndAlso Format(DateTime.Parse(rs9.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    hora_ini = Format(DateTime.Parse(rs9.Fields("mie_ci2").Value.ToString), "HH:mm:ss")

                                    If IsDBNull(rs9.Fields("ret_sal_mie").Value) = False And rs9.Fields("ret_sal_mie").Value.ToString <> "" AndAlso Format(DateTime.Parse(rs9.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_ini = Format(Date.Parse(SumarHoras(rs9.Fields("mie_ci2").Value.ToString, rs9.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If

                                If IsDBNull(rs9.Fields("mie_ap2").Value) = False AndAlso Format(DateTime.Parse(rs9.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = Format(DateTime.Parse(rs9.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                ' Worked case: mie_ci2 16:00:00 and mie_ap2 23:59:59. Every time
                                ' from 16:00:00 on gives True, since hora_actual never passes
                                ' 23:59:59.
                                If hora_fin > hora_ini Then

                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_fin < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If

                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_ini > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If

                                End If

                                If hora_ini > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                End If

                                pasada_cierre = True
                                Exit Function

                            End If

                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_cierre - activo 2 - dia 3 - " & cuenta_m9 & " num_part: " & num_part_m9)
                        End Try

                        Try

                            ' Thursday's shift 2 block uses jue_ci2, jue_ap2 and ret_sal_jue.
                            If dia_actual = 4 Then
                                If IsDBNull(rs9.Fields("jue_ci2").Value) = False AndAlso Format(DateTime.Parse(rs9.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    hora_ini = Format(DateTime.Parse(rs9.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs9.Fields("ret_sal_jue").Value) = False And rs9.Fields("ret_sal_jue").Value.ToString <> "" AndAlso Format(DateTime.Parse(rs9.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' When ret_sal_jue applies, SumarHoras gets jue_ci2 rather
                                        ' than jue_ci1, so the shared tolerance is combined with
                                        ' this shift's own start.
                                        hora_ini = Format(Date.Parse(SumarHoras(rs9.Fields("jue_ci2").Value.ToString, rs9.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                If IsDBNull(rs9.Fields("jue_ap2").Value) = False AndAlso Format(DateTime.Parse(rs9.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = Format(DateTime.Parse(rs9.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If hora_fin > hora_ini Then

                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_fin < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If

                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_ini > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If

                                End If

                                If hora_ini > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                End If

                                pasada_cierre = True
                                Exit Function

                            End If

                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_cierre - activo 2 - dia 4 - " & cuenta_m9 & " num_part: " & num_part_m9)
                        End Try

                        Try

                            ' Friday's shift 2 block uses vie_ci2, vie_ap2 and ret_sal_vie.
                            If dia_actual = 5 Then

                                If IsDBNull(rs9.Fields("vie_ci2").Value) = False AndAlso Format(DateTime.Parse(rs9.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    hora_ini = Format(DateTime.Parse(rs9.Fields("vie_ci2").Value.ToString), "HH:mm:ss")

                                    If IsDBNull(rs9.Fields("ret_sal_vie").Value) = False And rs9.Fields("ret_sal_vie").Value.ToString <> "" AndAlso Format(DateTime.Parse(rs9.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_ini = Format(Date.Parse(SumarHoras(rs9.Fields("vie_ci2").Value.ToString, rs9.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If

                                If IsDBNull(rs9.Fields("vie_ap2").Value) = False AndAlso Format(DateTime.Parse(rs9.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = Format(DateTime.Parse(rs9.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                ' If vie_ci1 was unset for shift 1 and vie_ci2 is also 00:00:00,
                                ' hora_ini is still midnight. Once vie_ap2 is set, the window runs
                                ' from 00:00:00 to vie_ap2.
                                If hora_fin > hora_ini Then

                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_fin < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If

                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_ini > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If

                                End If

                                If hora_ini > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                End If

                                pasada_cierre = True
                                Exit Function
                            End If

                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_cierre - activo 2 - dia 5 - " & cuenta_m9 & " num_part: " & num_part_m9)
                        End Try

                        Try

                            ' Saturday's shift 2 block uses sab_ci2, sab_ap2 and ret_sal_sab.
                            If dia_actual = 6 Then

                                If IsDBNull(rs9.Fields("sab_ci2").Value) = False AndAlso Format(DateTime.Parse(rs9.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    hora_ini = Format(DateTime.Parse(rs9.Fields("sab_ci2").Value.ToString), "HH:mm:ss")

                                    If IsDBNull(rs9.Fields("ret_sal_sab").Value) = False And rs9.Fields("ret_sal_sab").Value.ToString <> "" AndAlso Format(DateTime.Parse(rs9.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_ini = Format(Date.Parse(SumarHoras(rs9.Fields("sab_ci2").Value.ToString, rs9.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If

                                If IsDBNull(rs9.Fields("sab_ap2").Value) = False AndAlso Format(DateTime.Parse(rs9.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = Format(DateTime.Parse(rs9.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                ' If both sab_ci2 and sab_ap2 are 00:00:00, this block tests
                                ' exactly the times shift 1 read for Saturday. It then returns the
                                ' same answer that shift 1 set aside.
                                If hora_fin > hora_ini Then

                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_fin < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If

                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_ini > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If

                                End If

                                If hora_ini > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                End If

                                pasada_cierre = True
                                Exit Function
                            End If

                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_cierre - activo 2 - dia 6 - " & cuenta_m9 & " num_part: " & num_part_m9)
                        End Try

                        Try

                            ' Sunday's shift 2 block uses dom_ci2, dom_ap2 and ret_sal_dom, and it
                            ' is the last block that can match.
                            If dia_actual = 7 Then
                                If IsDBNull(rs9.Fields("dom_ci2").Value) = False AndAlso Format(DateTime.Parse(rs9.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    hora_ini = Format(DateTime.Parse(rs9.Fields("dom_ci2").Value.ToString), "HH:mm:ss")

                                    If IsDBNull(rs9.Fields("ret_sal_dom").Value) = False And rs9.Fields("ret_sal_dom").Value.ToString <> "" AndAlso Format(DateTime.Parse(rs9.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_ini = Format(Date.Parse(SumarHoras(rs9.Fields("dom_ci2").Value.ToString, rs9.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If

                                If IsDBNull(rs9.Fields("dom_ap2").Value) = False AndAlso Format(DateTime.Parse(rs9.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = Format(DateTime.Parse(rs9.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If hora_fin > hora_ini Then

                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_fin < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If

                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_ini > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If

                                End If

                                If hora_ini > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                End If

                                pasada_cierre = True
                                Exit Function

                            End If

                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_cierre - activo 2 - dia 7     - " & cuenta_m9 & " num_part: " & num_part_m9)
                        End Try

                    End If
                End If

            End If

            ' This is reached when there is no row, neither shift decided for today, or a block
            ' raised an error. When shift 2 is active, its block for today always returns unless
            ' it fails.
            rs9.Close()

            ' Any True from above has already returned, so this reset only confirms the default
            ' result.
            pasada_cierre = False

        Catch ex As Exception
            ' Err.Clear resets only the Visual Basic Err object. The exception text still comes
            ' from ex in the two log calls below.
            Err.Clear()


            ' The recordset is closed only if it is open, which is when State is non-zero.
            If (rs9 Is Nothing) = False Then
                If rs9.State > 0 Then
                    rs9.Filter = ""
                    rs9.Close()
                End If
                ' Once rs9 is Nothing, the Finally test below is false, so the recordset is not
                ' closed a second time.
                rs9 = Nothing
            End If

            ' One failure writes two log entries: one with the account and partition, and one with
            ' only the function name.
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - Pasada Cierre -  -  Cuenta - " & cuenta_m9 & " num_part - " & num_part_m9)
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_cierre")
        Finally
            ' On the normal path, rs9 was already closed before the final reset, so State is 0
            ' here. On the Exit Function returns inside the day blocks it is still open, and this
            ' line is what closes it.
            If Not rs9 Is Nothing AndAlso rs9.State > 0 Then rs9.Close()
        End Try

    End Function

End Module
