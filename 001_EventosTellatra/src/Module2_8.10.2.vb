' Works out, for one account and partition, whether today's closing moment has gone by, and is the
' only function in this part of Module2_8. It loads one row from the horario table over the dbs
' connection, takes the weekday and the current clock time, and turns each stored close, open and
' delay value into a time of day on a common base date before comparing them. Schedule 1 runs
' first through seven weekday blocks, of which only today's acts; it either returns True or passes
' control to schedule 2 through the revisar_activo2 label. hora_inicio and hora_fin are shared by
' both schedules, SumarHoras supplies delayed close times, and exceptions are caught and written
' through errors_log rather than passed to the caller.
Imports System.ServiceProcess
Imports ADODB

Partial Module Module2_8
#Region "PasadaCierre"

    ''' <summary>
    ''' Returns True when today's closing time for this account and partition, after that weekday's
    ''' delay, has already passed. It reads two optional weekly schedules from the first matching
    ''' "horario" row. A True from schedule 1 is final unless schedule 2 is active. Otherwise
    ''' schedule 2, when active, gives the
    ''' answer. Any other outcome returns False.
    ''' </summary>
    Private Function pasada_cierre(ByVal cuenta_m8 As String, ByVal num_part_m8 As String) As Boolean

        ' The recordset is created before the outer Try so that both its Catch and its Finally can
        ' reach it. The same recordset serves every schedule and day block below, and all of them
        ' read fields of its single current row.
        Dim rs_m8 As ADODB.Recordset = New ADODB.Recordset
        ' hora_inicio, hora_fin and hora_actual are each set from an "HH:mm:ss" string. The
        ' conversion back to Date keeps only the time of day, so all three share one base date and
        ' the comparisons below act on clock time alone.
        Dim hora_inicio As Date
        ' An unassigned Date holds midnight on the base date, the earliest time of day. That
        ' default makes an open or close time left unset behave exactly like 00:00:00 in every
        ' comparison below, for hora_inicio as well as hora_fin.
        Dim hora_fin As Date
        Dim hora_actual As Date
        ' Holds 1 to 7 once set. Each day block compares against it, so at most one block per
        ' schedule does any work on a given call.
        Dim dia_semana As Integer

        ' Default result for every path that does not decide otherwise: no row, both schedules
        ' inactive, or a failure.
        pasada_cierre = False

        ' Everything that touches the clock or the database runs inside this Try. Any exception
        ' that a day block does not handle itself ends in the Catch below, with the result still
        ' at False.
        Try
            ' FirstDayOfWeek.Monday numbers the days Monday = 1 through Sunday = 7. This matches
            ' the lun, mar, mie, jue, vie, sab and dom field prefixes tested below.
            dia_semana = Weekday(Now, 2)
            ' The round trip through UTC ends on the local clock time. Only hours, minutes and
            ' seconds are kept, so the value compares directly with the stored schedule times.
            Dim temp_hora As DateTime = Now
            temp_hora = temp_hora.ToUniversalTime()
            ' hora_actual is fixed once, here. Every later test in both schedules compares against
            ' this one value, so the answer refers to a single instant even when the rest of the
            ' function takes time.
            hora_actual = Format(temp_hora.ToLocalTime(), "HH:mm:ss")

            ' Single quotes in both values are doubled so that each stays inside its SQL string
            ' literal. Only the current (first) row is read, so any further rows for the same
            ' account and partition are ignored.
            rs_m8.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m8, "'", "''") & "' and num_part = '" & Replace(num_part_m8, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' With no row, control skips both schedules and reaches the close below, which returns
            ' False.
            If rs_m8.EOF = False Then
                ' A schedule counts as active only when the field's text is exactly "True". Null
                ' or any other text leaves it inactive.
                If Not IsDBNull(rs_m8.Fields("activo1").Value) Then
                    ' Any text other than exactly "True", such as "1", skips all seven schedule 1
                    ' blocks, and control drops straight to revisar_activo2.
                    If rs_m8.Fields("activo1").Value.ToString = "True" Then

                        ' Each weekday has its own Try. A parse failure in today's fields is
                        ' logged, and the later day blocks do not match the day. Control then
                        ' continues to schedule 2 instead of leaving the function.
                        Try
                            ' Only the block whose number equals dia_semana does any work. The
                            ' other six test their day number, find no match and leave their Try
                            ' at once.
                            If dia_semana = 1 Then
                                ' A close time of 00:00:00 counts as not set and leaves hora_fin
                                ' unchanged. hora_fin starts at midnight, and midnight is never
                                ' later than hora_actual. So a day with no close time reaches the
                                ' final test as already passed.
                                If Not IsDBNull(rs_m8.Fields("lun_ci1").Value) AndAlso Format(DateTime.Parse(rs_m8.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' The stored value passes through DateTime.Parse and Format
                                    ' before it reaches hora_fin, so a field holding a full date
                                    ' and time keeps only its clock part. Text that cannot be
                                    ' parsed raises here and lands in this day's Catch.
                                    hora_fin = Format(DateTime.Parse(rs_m8.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                    ' The delay field belongs to the weekday, not to the schedule.
                                    ' The same ret_sal_lun is applied to lun_ci1 here and to
                                    ' lun_ci2 in schedule 2. An empty, null or 00:00:00 delay
                                    ' keeps the plain close time.
                                    If Not IsDBNull(rs_m8.Fields("ret_sal_lun").Value) And rs_m8.Fields("ret_sal_lun").Value.ToString <> "" Then
                                        ' Because the outer test uses And, both of its sides run
                                        ' even for a null delay. DBNull's ToString gives an empty
                                        ' string, so a null ret_sal_lun fails the test without
                                        ' raising. This inner If keeps DateTime.Parse away from an
                                        ' empty delay.
                                        If Format(DateTime.Parse(rs_m8.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The delayed close time is reduced to "HH:mm:ss" like
                                            ' every other value, so it stays on the same base date
                                            ' as hora_actual.
                                            hora_fin = Format(DateTime.Parse(SumarHoras(rs_m8.Fields("lun_ci1").Value.ToString, rs_m8.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                ' An open time of 00:00:00 counts as not set. The open time only
                                ' matters when it is later than the close time, which marks a
                                ' schedule that runs past midnight.
                                If Not IsDBNull(rs_m8.Fields("lun_ap1").Value) AndAlso Format(DateTime.Parse(rs_m8.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Example: lun_ap1 of 08:00:00 with lun_ci1 of 18:00:00 leaves
                                    ' hora_inicio below hora_fin. The overnight test is then
                                    ' skipped, and only the close time decides.
                                    hora_inicio = Format(DateTime.Parse(rs_m8.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                ' Overnight schedule. Example: open 22:00:00, close 06:00:00. At
                                ' 23:00:00 the open time has passed. At 03:00:00 the close time
                                ' has not come yet. Both give False. At 10:00:00 neither test
                                ' holds, so the check below returns True.
                                If hora_inicio > hora_fin Then
                                    ' The first half of this test always holds, because an
                                    ' HH:mm:ss time on the base date never exceeds 23:59:59, so
                                    ' the branch turns on hora_inicio < hora_actual. Take open
                                    ' 22:00:00 and close 06:00:00 at exactly 22:00:00: neither
                                    ' branch holds, and the close check below returns True.
                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_inicio < hora_actual Then
                                        pasada_cierre = False
                                        ' A False from schedule 1 is not final. Schedule 2 may
                                        ' still report that its close time has passed.
                                        GoTo revisar_activo2
                                    ElseIf hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_fin > hora_actual Then
                                        ' When an open time is set but no close time, hora_fin is
                                        ' midnight and this branch can never be taken. Example:
                                        ' open 08:00:00 with no close gives False at 09:00:00
                                        ' through the branch above. At 07:00:00 it falls through
                                        ' to the close check and gives True.
                                        pasada_cierre = False
                                        ' The GoTo may leave this Try because the label lies
                                        ' outside it. The Catch and the six remaining day blocks
                                        ' are bypassed.
                                        GoTo revisar_activo2
                                    End If
                                End If

                                ' Same-day schedule, or an overnight one outside its hours. Only
                                ' the close time is compared, and reaching it exactly counts as
                                ' passed. Example: with a close time of 18:00:00, 17:59:59 gives
                                ' False and 18:00:00 gives True. Open 08:00:00 with close 18:00:00
                                ' at 05:00:00 also gives False.
                                If hora_fin > hora_actual Then
                                    ' When the delay applies, hora_fin holds the value SumarHoras
                                    ' produced from lun_ci1 and ret_sal_lun, not the stored close
                                    ' time. So this comparison moves with the delay.
                                    pasada_cierre = False
                                    GoTo revisar_activo2
                                Else
                                    ' A passed close time in schedule 1 is final when schedule 2 is
                                    ' not active; with schedule 2 active, schedule 2 gives the answer.
                                    If Not IsDBNull(rs_m8.Fields("activo2").Value) AndAlso rs_m8.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    ' Leaving here skips the explicit Close further down. The
                                    ' outer Finally closes the recordset, because its State is
                                    ' still nonzero.
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            ' The log text names the schedule, the day, the account and the
                            ' partition, so a bad stored value can be traced to its row.
                            Err.Clear()
                            ' Err.Clear above resets the Err object, which VB also fills when a
                            ' Catch takes an exception. A failure partway through the block may
                            ' already have changed hora_fin or hora_inicio, and schedule 2 starts
                            ' from whatever values were left.
                            errors_log(ex.Message, "Servicio Eventos - Module2.8 - Pasada Cierre - Activo 1 -  Dia 1 -  Cuenta - " & cuenta_m8 & " num_part - " & num_part_m8)
                        End Try

                        ' Tuesday, with the same rules as Monday, using mar_ci1, mar_ap1 and
                        ' ret_sal_mar.
                        Try
                            ' Tuesday is dia_semana 2. On a Tuesday the Monday block never acts,
                            ' so control always arrives here with hora_inicio and hora_fin still
                            ' at midnight.
                            If dia_semana = 2 Then
                                ' Example: mar_ci1 of 17:30:00 with no usable ret_sal_mar sets
                                ' hora_fin to 17:30:00. A mar_ci1 stored as 00:00:00 leaves
                                ' hora_fin at midnight.
                                If Not IsDBNull(rs_m8.Fields("mar_ci1").Value) AndAlso Format(DateTime.Parse(rs_m8.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = Format(DateTime.Parse(rs_m8.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_m8.Fields("ret_sal_mar").Value) And rs_m8.Fields("ret_sal_mar").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_m8.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_fin = Format(DateTime.Parse(SumarHoras(rs_m8.Fields("mar_ci1").Value.ToString, rs_m8.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rs_m8.Fields("mar_ap1").Value) AndAlso Format(DateTime.Parse(rs_m8.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = Format(DateTime.Parse(rs_m8.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                ' With no open time, hora_inicio stays at midnight and can never
                                ' exceed hora_fin. This test is then false, and only the same-day
                                ' check below applies.
                                If hora_inicio > hora_fin Then
                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_inicio < hora_actual Then
                                        pasada_cierre = False
                                        GoTo revisar_activo2
                                    ElseIf hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_fin > hora_actual Then
                                        pasada_cierre = False
                                        GoTo revisar_activo2
                                    End If
                                End If

                                ' Example: a close of 17:30:00 at 16:00:00 gives False and jumps
                                ' to schedule 2. At 17:30:00 or later, control goes to the Else.
                                If hora_fin > hora_actual Then
                                    pasada_cierre = False
                                    GoTo revisar_activo2
                                Else
                                    ' activo2 is read here with the same "True" rule that
                                    ' revisar_activo2 applies later. A change to what counts as
                                    ' active has to be made in all of these places, or the two
                                    ' checks will disagree.
                                    If Not IsDBNull(rs_m8.Fields("activo2").Value) AndAlso rs_m8.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.8 - Pasada Cierre - Activo 1 -  Dia 2 -  Cuenta - " & cuenta_m8 & " num_part - " & num_part_m8)
                        End Try

                        ' Wednesday, with the same rules, using mie_ci1, mie_ap1 and ret_sal_mie.
                        Try
                            ' Wednesday, dia_semana 3, mirrors Monday field for field. There are
                            ' seven schedule 1 blocks and seven schedule 2 blocks, so a change to
                            ' one day's rules has to be repeated in each of them to keep the days
                            ' consistent.
                            If dia_semana = 3 Then
                                If Not IsDBNull(rs_m8.Fields("mie_ci1").Value) AndAlso Format(DateTime.Parse(rs_m8.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = Format(DateTime.Parse(rs_m8.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_m8.Fields("ret_sal_mie").Value) And rs_m8.Fields("ret_sal_mie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_m8.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' SumarHoras receives the raw field texts of mie_ci1
                                            ' and ret_sal_mie, not their HH:mm:ss forms. Its
                                            ' result must be text that DateTime.Parse accepts, or
                                            ' this day's Catch logs the failure.
                                            hora_fin = Format(DateTime.Parse(SumarHoras(rs_m8.Fields("mie_ci1").Value.ToString, rs_m8.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rs_m8.Fields("mie_ap1").Value) AndAlso Format(DateTime.Parse(rs_m8.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = Format(DateTime.Parse(rs_m8.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                If hora_inicio > hora_fin Then
                                    ' Example: open 21:00:00, close 02:00:00 and a current time of
                                    ' 21:30:00 give hora_inicio < hora_actual. The result is False
                                    ' and a jump to schedule 2.
                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_inicio < hora_actual Then
                                        pasada_cierre = False
                                        GoTo revisar_activo2
                                    ElseIf hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_fin > hora_actual Then
                                        pasada_cierre = False
                                        GoTo revisar_activo2
                                    End If
                                End If

                                If hora_fin > hora_actual Then
                                    pasada_cierre = False
                                    GoTo revisar_activo2
                                Else
                                    If Not IsDBNull(rs_m8.Fields("activo2").Value) AndAlso rs_m8.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_cierre - activo 1 - dia 3 - " & cuenta_m8 & " num_part: " & num_part_m8)
                        End Try

                        ' Thursday, with the same rules, using jue_ci1, jue_ap1 and ret_sal_jue.
                        Try
                            If dia_semana = 4 Then
                                ' AndAlso stops before DateTime.Parse when jue_ci1 is null, so a
                                ' null close never raises. Non-null text that cannot be parsed
                                ' does raise, and the Catch below logs it.
                                If Not IsDBNull(rs_m8.Fields("jue_ci1").Value) AndAlso Format(DateTime.Parse(rs_m8.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = Format(DateTime.Parse(rs_m8.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                    ' The delay test uses And, unlike the AndAlso on the close
                                    ' field. It is safe here only because DBNull's ToString
                                    ' returns an empty string, which makes a null ret_sal_jue fail
                                    ' the test quietly.
                                    If Not IsDBNull(rs_m8.Fields("ret_sal_jue").Value) And rs_m8.Fields("ret_sal_jue").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_m8.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_fin = Format(DateTime.Parse(SumarHoras(rs_m8.Fields("jue_ci1").Value.ToString, rs_m8.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rs_m8.Fields("jue_ap1").Value) AndAlso Format(DateTime.Parse(rs_m8.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = Format(DateTime.Parse(rs_m8.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                If hora_inicio > hora_fin Then
                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_inicio < hora_actual Then
                                        pasada_cierre = False
                                        GoTo revisar_activo2
                                    ElseIf hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_fin > hora_actual Then
                                        pasada_cierre = False
                                        GoTo revisar_activo2
                                    End If
                                End If

                                ' Example: jue_ci1 of 20:00:00 with jue_ap1 of 22:00:00 is treated
                                ' as overnight. At 21:00:00 neither overnight branch holds,
                                ' because 21:00:00 is before the open time and after the close
                                ' time. This test, 20:00:00 > 21:00:00, then fails, and the day
                                ' counts as passed.
                                If hora_fin > hora_actual Then
                                    pasada_cierre = False
                                    GoTo revisar_activo2
                                Else
                                    If Not IsDBNull(rs_m8.Fields("activo2").Value) AndAlso rs_m8.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_cierre - activo 1 - dia 4 - " & cuenta_m8 & " num_part: " & num_part_m8)
                        End Try

                        ' Friday, with the same rules, using vie_ci1, vie_ap1 and ret_sal_vie.
                        Try
                            ' Friday, dia_semana 5, follows the same steps. The earlier blocks did
                            ' nothing on a Friday, since each of them failed its day test.
                            If dia_semana = 5 Then
                                If Not IsDBNull(rs_m8.Fields("vie_ci1").Value) AndAlso Format(DateTime.Parse(rs_m8.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = Format(DateTime.Parse(rs_m8.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_m8.Fields("ret_sal_vie").Value) And rs_m8.Fields("ret_sal_vie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_m8.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_fin = Format(DateTime.Parse(SumarHoras(rs_m8.Fields("vie_ci1").Value.ToString, rs_m8.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                ' vie_ap1 is read even when vie_ci1 was null or 00:00:00. In that
                                ' case hora_fin is midnight, and any open time that is set makes
                                ' the next test true.
                                If Not IsDBNull(rs_m8.Fields("vie_ap1").Value) AndAlso Format(DateTime.Parse(rs_m8.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = Format(DateTime.Parse(rs_m8.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                If hora_inicio > hora_fin Then
                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_inicio < hora_actual Then
                                        pasada_cierre = False
                                        GoTo revisar_activo2
                                    ElseIf hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_fin > hora_actual Then
                                        pasada_cierre = False
                                        GoTo revisar_activo2
                                    End If
                                End If

                                ' Reaching this test means the overnight branches, if entered,
                                ' found the current time neither after the open time nor before
                                ' the close time.
                                If hora_fin > hora_actual Then
                                    pasada_cierre = False
                                    GoTo revisar_activo2
                                Else
                                    If Not IsDBNull(rs_m8.Fields("activo2").Value) AndAlso rs_m8.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_cierre - activo 1 - dia 5 - " & cuenta_m8 & " num_part: " & num_part_m8)
                        End Try

                        ' Saturday, with the same rules, using sab_ci1, sab_ap1 and ret_sal_sab.
                        Try
                            ' Saturday, dia_semana 6, with the same structure. A parse failure in
                            ' any sab field is logged by its Catch, and control continues to the
                            ' Sunday block and then to revisar_activo2.
                            If dia_semana = 6 Then
                                If Not IsDBNull(rs_m8.Fields("sab_ci1").Value) AndAlso Format(DateTime.Parse(rs_m8.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = Format(DateTime.Parse(rs_m8.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_m8.Fields("ret_sal_sab").Value) And rs_m8.Fields("ret_sal_sab").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_m8.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_fin = Format(DateTime.Parse(SumarHoras(rs_m8.Fields("sab_ci1").Value.ToString, rs_m8.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rs_m8.Fields("sab_ap1").Value) AndAlso Format(DateTime.Parse(rs_m8.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = Format(DateTime.Parse(rs_m8.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                ' Example: sab_ap1 of 23:00:00 with sab_ci1 of 01:00:00 is
                                ' overnight. At 00:30:00 the first branch fails because 23:00:00
                                ' is not before 00:30:00, and the second gives False because
                                ' 01:00:00 is later.
                                If hora_inicio > hora_fin Then
                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_inicio < hora_actual Then
                                        pasada_cierre = False
                                        GoTo revisar_activo2
                                    ElseIf hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_fin > hora_actual Then
                                        pasada_cierre = False
                                        GoTo revisar_activo2
                                    End If
                                End If

                                If hora_fin > hora_actual Then
                                    pasada_cierre = False
                                    GoTo revisar_activo2
                                Else
                                    ' On a Saturday with a passed close time, a true activo2 here
                                    ' means the result is not yet decided. Schedule 2 will set it
                                    ' from the sab_ci2 and sab_ap2 fields.
                                    If Not IsDBNull(rs_m8.Fields("activo2").Value) AndAlso rs_m8.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_cierre - activo 1 - dia 6 - " & cuenta_m8 & " num_part: " & num_part_m8)
                        End Try

                        ' Sunday, with the same rules, using dom_ci1, dom_ap1 and ret_sal_dom.
                        Try
                            ' Sunday is 7 in the Monday-first numbering, and this is the last
                            ' schedule 1 block. When it does not leave the function or jump,
                            ' control falls into revisar_activo2 below it.
                            If dia_semana = 7 Then
                                If Not IsDBNull(rs_m8.Fields("dom_ci1").Value) AndAlso Format(DateTime.Parse(rs_m8.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = Format(DateTime.Parse(rs_m8.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_m8.Fields("ret_sal_dom").Value) And rs_m8.Fields("ret_sal_dom").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_m8.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_fin = Format(DateTime.Parse(SumarHoras(rs_m8.Fields("dom_ci1").Value.ToString, rs_m8.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rs_m8.Fields("dom_ap1").Value) AndAlso Format(DateTime.Parse(rs_m8.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Example: dom_ap1 of 10:00:00 with dom_ci1 stored as 00:00:00
                                    ' makes hora_inicio later than the midnight hora_fin. The
                                    ' overnight branch then decides: 11:00:00 gives False, and
                                    ' 09:00:00 gives True.
                                    hora_inicio = Format(DateTime.Parse(rs_m8.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                If hora_inicio > hora_fin Then
                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_inicio < hora_actual Then
                                        pasada_cierre = False
                                        GoTo revisar_activo2
                                    ElseIf hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_fin > hora_actual Then
                                        pasada_cierre = False
                                        GoTo revisar_activo2
                                    End If
                                End If

                                If hora_fin > hora_actual Then
                                    pasada_cierre = False
                                    GoTo revisar_activo2
                                Else
                                    If Not IsDBNull(rs_m8.Fields("activo2").Value) AndAlso rs_m8.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_cierre - activo 1 - dia 7 - " & cuenta_m8 & " num_part: " & num_part_m8)
                        End Try

                    End If
                End If

' Control reaches this point by a GoTo when schedule 1 said not passed. It also falls through when
' schedule 1 is inactive or null, when today's block failed, or when schedule 1 found its close
' time passed with schedule 2 active.
revisar_activo2:
                ' Schedule 2 follows the same "True" text rule as schedule 1.
                If Not IsDBNull(rs_m8.Fields("activo2").Value) Then
                    ' Schedule 2 is tested the same way whatever path led here: schedule 1
                    ' inactive, not passed, failed, or passed with schedule 2 active. The route
                    ' taken does not change this test.
                    If rs_m8.Fields("activo2").Value.ToString = "True" Then

                        ' hora_inicio and hora_fin are not reset before schedule 2. A field
                        ' counted as not set here keeps the value that schedule 1 assigned, or
                        ' midnight when schedule 1 assigned none.
                        Try
                            ' As in schedule 1, only the block for dia_semana acts. When its day
                            ' matches and nothing fails, that block alone sets the value returned.
                            If dia_semana = 1 Then
                                ' Schedule 2 uses its own close and open fields but the same
                                ' weekday delay as schedule 1.
                                If Not IsDBNull(rs_m8.Fields("lun_ci2").Value) AndAlso Format(DateTime.Parse(rs_m8.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = Format(DateTime.Parse(rs_m8.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_m8.Fields("ret_sal_lun").Value) And rs_m8.Fields("ret_sal_lun").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_m8.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_fin = Format(DateTime.Parse(SumarHoras(rs_m8.Fields("lun_ci2").Value.ToString, rs_m8.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                ' Example of a carried value: lun_ap1 of 22:00:00 with lun_ap2
                                ' stored as 00:00:00 leaves hora_inicio at 22:00:00. Schedule 2 is
                                ' then judged with schedule 1's open time.
                                If Not IsDBNull(rs_m8.Fields("lun_ap2").Value) AndAlso Format(DateTime.Parse(rs_m8.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = Format(DateTime.Parse(rs_m8.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                ' Same overnight rule as schedule 1. Here every outcome leaves the
                                ' function, because schedule 2 gives the final answer.
                                If hora_inicio > hora_fin Then
                                    ' Example: lun_ap2 of 23:00:00 and lun_ci2 of 05:00:00. At
                                    ' 23:30:00 this branch returns False. At 04:00:00 the next
                                    ' branch returns False, because 05:00:00 is later.
                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_inicio < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_fin > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If

                                ' Same-day rule. This result, True or False, is returned as it
                                ' stands.
                                If hora_fin > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    ' As with every Exit Function in the day blocks, the recordset
                                    ' is still open here, and the outer Finally closes it.
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            ' After a failure in schedule 2, control falls to the close below and
                            ' the function returns False.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_cierre - activo 2 - dia 1 - " & cuenta_m8 & " num_part: " & num_part_m8)
                        End Try

                        ' Tuesday, using mar_ci2, mar_ap2 and ret_sal_mar.
                        Try
                            If dia_semana = 2 Then
                                If Not IsDBNull(rs_m8.Fields("mar_ci2").Value) AndAlso Format(DateTime.Parse(rs_m8.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' mar_ci2 replaces hora_fin only when it is set. With mar_ci2
                                    ' null or 00:00:00, hora_fin keeps whatever schedule 1 left in
                                    ' it for today: the plain or delayed mar_ci1, or midnight if
                                    ' schedule 1 set nothing.
                                    hora_fin = Format(DateTime.Parse(rs_m8.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_m8.Fields("ret_sal_mar").Value) And rs_m8.Fields("ret_sal_mar").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_m8.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_fin = Format(DateTime.Parse(SumarHoras(rs_m8.Fields("mar_ci2").Value.ToString, rs_m8.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rs_m8.Fields("mar_ap2").Value) AndAlso Format(DateTime.Parse(rs_m8.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = Format(DateTime.Parse(rs_m8.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If hora_inicio > hora_fin Then
                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_inicio < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_fin > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If

                                ' Example: a mar_ci2 of 14:00:00 returns False at 13:59:59 and
                                ' True at 14:00:00. That value goes straight to the caller.
                                If hora_fin > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_cierre - activo 2 - dia 2 - " & cuenta_m8 & " num_part: " & num_part_m8)
                        End Try

                        ' Wednesday, using mie_ci2, mie_ap2 and ret_sal_mie.
                        Try
                            If dia_semana = 3 Then
                                If Not IsDBNull(rs_m8.Fields("mie_ci2").Value) AndAlso Format(DateTime.Parse(rs_m8.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = Format(DateTime.Parse(rs_m8.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_m8.Fields("ret_sal_mie").Value) And rs_m8.Fields("ret_sal_mie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_m8.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The same rule as in schedule 1 applies to the
                                            ' helper: SumarHoras gets the raw texts of mie_ci2 and
                                            ' ret_sal_mie, and text that DateTime.Parse cannot
                                            ' read sends control to this day's Catch.
                                            hora_fin = Format(DateTime.Parse(SumarHoras(rs_m8.Fields("mie_ci2").Value.ToString, rs_m8.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rs_m8.Fields("mie_ap2").Value) AndAlso Format(DateTime.Parse(rs_m8.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = Format(DateTime.Parse(rs_m8.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                ' hora_inicio may still hold mie_ap1 from schedule 1. A later
                                ' mie_ap1 with an unset mie_ap2 can therefore turn a same-day
                                ' mie_ci2 into an overnight case here.
                                If hora_inicio > hora_fin Then
                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_inicio < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_fin > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If

                                If hora_fin > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_cierre - activo 2 - dia 3 - " & cuenta_m8 & " num_part: " & num_part_m8)
                        End Try

                        ' Thursday, using jue_ci2, jue_ap2 and ret_sal_jue.
                        Try
                            ' Thursday, dia_semana 4, for schedule 2. A failure here is logged,
                            ' the remaining blocks do not match, and the function ends with False
                            ' at the close below.
                            If dia_semana = 4 Then
                                If Not IsDBNull(rs_m8.Fields("jue_ci2").Value) AndAlso Format(DateTime.Parse(rs_m8.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = Format(DateTime.Parse(rs_m8.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_m8.Fields("ret_sal_jue").Value) And rs_m8.Fields("ret_sal_jue").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_m8.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_fin = Format(DateTime.Parse(SumarHoras(rs_m8.Fields("jue_ci2").Value.ToString, rs_m8.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rs_m8.Fields("jue_ap2").Value) AndAlso Format(DateTime.Parse(rs_m8.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = Format(DateTime.Parse(rs_m8.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If hora_inicio > hora_fin Then
                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_inicio < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_fin > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If

                                ' Example: jue_ci2 of 19:00:00 at 20:15:00 is not later than the
                                ' current time, so the function returns True.
                                If hora_fin > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_cierre - activo 2 - dia 4 - " & cuenta_m8 & " num_part: " & num_part_m8)
                        End Try

                        ' Friday, using vie_ci2, vie_ap2 and ret_sal_vie.
                        Try
                            ' Friday for schedule 2 uses the same steps as the other days. Only
                            ' the field names differ: vie_ci2, vie_ap2 and ret_sal_vie.
                            If dia_semana = 5 Then
                                If Not IsDBNull(rs_m8.Fields("vie_ci2").Value) AndAlso Format(DateTime.Parse(rs_m8.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = Format(DateTime.Parse(rs_m8.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_m8.Fields("ret_sal_vie").Value) And rs_m8.Fields("ret_sal_vie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_m8.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_fin = Format(DateTime.Parse(SumarHoras(rs_m8.Fields("vie_ci2").Value.ToString, rs_m8.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rs_m8.Fields("vie_ap2").Value) AndAlso Format(DateTime.Parse(rs_m8.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = Format(DateTime.Parse(rs_m8.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                ' With both vie_ap2 and vie_ci2 unset and schedule 1 setting
                                ' nothing, both times are midnight. This test is false, and the
                                ' close check below returns True at any hour.
                                If hora_inicio > hora_fin Then
                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_inicio < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_fin > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If

                                If hora_fin > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_cierre - activo 2 - dia 5 - " & cuenta_m8 & " num_part: " & num_part_m8)
                        End Try

                        ' Saturday, using sab_ci2, sab_ap2 and ret_sal_sab.
                        Try
                            ' Saturday for schedule 2. The delay is still ret_sal_sab, shared with
                            ' schedule 1, so changing that field moves both schedules' Saturday
                            ' close times.
                            If dia_semana = 6 Then
                                If Not IsDBNull(rs_m8.Fields("sab_ci2").Value) AndAlso Format(DateTime.Parse(rs_m8.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = Format(DateTime.Parse(rs_m8.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_m8.Fields("ret_sal_sab").Value) And rs_m8.Fields("ret_sal_sab").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_m8.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_fin = Format(DateTime.Parse(SumarHoras(rs_m8.Fields("sab_ci2").Value.ToString, rs_m8.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rs_m8.Fields("sab_ap2").Value) AndAlso Format(DateTime.Parse(rs_m8.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = Format(DateTime.Parse(rs_m8.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If hora_inicio > hora_fin Then
                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_inicio < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_fin > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If

                                ' Reaching this test on a Saturday decides the result for good.
                                ' There is no third schedule and no further fallback.
                                If hora_fin > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_cierre - activo 2 - dia 6 - " & cuenta_m8 & " num_part: " & num_part_m8)
                        End Try

                        ' Sunday, using dom_ci2, dom_ap2 and ret_sal_dom.
                        Try
                            ' Sunday, the last schedule 2 block. When it does not leave the
                            ' function, control falls out of both activo2 checks to the close
                            ' below.
                            If dia_semana = 7 Then
                                If Not IsDBNull(rs_m8.Fields("dom_ci2").Value) AndAlso Format(DateTime.Parse(rs_m8.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = Format(DateTime.Parse(rs_m8.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_m8.Fields("ret_sal_dom").Value) And rs_m8.Fields("ret_sal_dom").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_m8.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_fin = Format(DateTime.Parse(SumarHoras(rs_m8.Fields("dom_ci2").Value.ToString, rs_m8.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rs_m8.Fields("dom_ap2").Value) AndAlso Format(DateTime.Parse(rs_m8.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = Format(DateTime.Parse(rs_m8.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                ' Example: dom_ap2 of 20:00:00 with dom_ci2 of 02:00:00 at
                                ' 01:00:00 gives False through the second branch. At 12:00:00
                                ' neither branch holds, and the check below returns True.
                                If hora_inicio > hora_fin Then
                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_inicio < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora_fin > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If

                                If hora_fin > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_cierre - activo 2 - dia 7     - " & cuenta_m8 & " num_part: " & num_part_m8)
                        End Try

                    End If
                End If
            End If

            ' Reached when no row matched, when neither schedule was active, or when today's block
            ' failed in the active schedules. All of these count as not passed.
            rs_m8.Close()
            ' Every assignment of True is followed at once by Exit Function. Reaching this line
            ' therefore always means the result is False.
            pasada_cierre = False
            ' Exit Function still runs the Finally. After the Close above, State is 0, so the
            ' Finally does not close the recordset again.
            Exit Function
        Catch ex As Exception
            ' This outer handler covers failures outside the per-day blocks: reading the weekday,
            ' opening the query, or reading the activo fields. pasada_cierre is still False at
            ' that point, so the caller receives not passed.
            Err.Clear()
            ' Close is called only when State is nonzero, meaning the recordset is not closed.
            If Not rs_m8 Is Nothing Then
                If rs_m8.State > 0 Then
                    rs_m8.Filter = ""
                    rs_m8.Close()
                End If
                ' Setting rs_m8 to Nothing makes the Finally's Is Nothing test skip its Close. The
                ' recordset closed in this handler is therefore not closed a second time.
                rs_m8 = Nothing
            End If
            ' The first entry carries the account and partition. The second carries only the
            ' function name.
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - Pasada Cierre -  -  Cuenta - " & cuenta_m8 & " num_part - " & num_part_m8)
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_cierre")
        Finally
            ' Runs after every exit, including each Exit Function inside the day blocks, which
            ' leave the recordset open; those are closed here. After the normal path State is 0,
            ' and after the Catch rs_m8 is Nothing, so nothing is closed twice.
            If Not rs_m8 Is Nothing AndAlso rs_m8.State > 0 Then rs_m8.Close()
        End Try

    End Function

#End Region

End Module
