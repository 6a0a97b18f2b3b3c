Partial Module Module2_1
    ''' <summary>
    ''' Looks up the schedule row for the account and partition, takes the columns for today's
    ''' weekday, and returns True when the current local time of day falls outside the enabled
    ''' opening windows. Window 1 is tested first when activo1 is "True"; if the time is past its
    ''' closing and activo2 is "True", control leaves that block so that window 2 decides instead.
    ''' Window 2 is then tested with the same ap_1 and cie_1 variables. Every time value goes
    ''' through an "HH:mm:ss" string and back to DateTime, so only the time of day is compared.
    ''' Errors in the outer layers end in False, while an error inside one day's block is logged and
    ''' the check goes on.
    ''' </summary>
    Private Function fuera_apert(ByVal cuenta_m1 As String, ByVal num_part_m1 As String) As Boolean
        Dim rs As ADODB.Recordset
        Try
            fuera_apert = False

            ' Weekday with FirstDayOfWeek.Monday numbers Monday as 1 through Sunday as 7, and this
            ' order matches the lun, mar, mie, jue, vie, sab and dom column prefixes that the dia
            ' tests below select.
            Dim dia As Integer = Weekday(Now, FirstDayOfWeek.Monday)

            ' Converting Now to UTC here and back with ToLocalTime on the next line gives the
            ' local clock time again, so the schedule is always compared against local time.
            Dim hora_local As DateTime = Now.ToUniversalTime()
            ' Format turns the time into an "HH:mm:ss" string, and assigning that string to a
            ' DateTime converts it back with only a time part, on the same date as
            ' DateTime.MinValue. Every schedule value below takes the same round trip, so for
            ' example 13:00:00 now and a stored 12:00:00 compare purely as times of day.
            Dim hora_local_c As DateTime = Format(hora_local.ToLocalTime, "HH:mm:ss")


            ' A new recordset is created on each call and is closed and released on every exit
            ' path below.
            rs = New ADODB.Recordset
            ' Single quotes in both inputs are doubled so that each value stays inside its string
            ' literal. The query runs on the shared connection dbs, and only the first returned
            ' row is ever read because the code never moves to a next row.
            rs.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m1, "'", "''") & "' and num_part = '" & Replace(num_part_m1, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' EOF is already True when no row matched; then neither window is examined and the
            ' function goes straight to the cleanup and returns False.
            If rs.EOF = False Then
                Try
                    'si se encontro horario
                    Dim ap_1 As DateTime = DateTime.MinValue
                    ' ap_1 and cie_1 start at DateTime.MinValue and are only ever overwritten,
                    ' never reset. A field that is null or midnight therefore leaves whatever
                    ' value was stored last, including window 1 values when window 2 is checked.
                    Dim cie_1 As DateTime = DateTime.MinValue

                    ' A null activo1 skips every window 1 check and goes straight to the window 2
                    ' block.
                    If Not IsDBNull(rs.Fields("activo1").Value) Then
                        ' The flag is compared by its text, so only a value whose ToString gives
                        ' exactly "True" enables window 1.
                        If rs.Fields("activo1").Value.ToString = "True" Then
                            'aca va para activo 1
                            If dia = 1 Then
                                'si es el dia 1 (lunes
                                '------------------------ACTIVO 1-------------------------------------------------------
                                Try
                                    ' A null or midnight opening time leaves ap_1 unchanged;
                                    ' throughout this function 00:00:00 serves as the marker for a
                                    ' time that is not set.
                                    If Not IsDBNull(rs.Fields("lun_ap1").Value) Then
                                        ' Both sides are formatted the same way, so the stored
                                        ' value is compared by time of day regardless of any date
                                        ' part it carries.
                                        If Format(DateTime.Parse(rs.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_1 = Format(DateTime.Parse(rs.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' When an early-arrival allowance is set, ap_1 is replaced
                                    ' below, so this step must come after the plain opening
                                    ' assignment or the allowance would be lost.
                                    If Not IsDBNull(rs.Fields("ret_ing_lun").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' ap_1 becomes the string that RestarHoras returns for
                                            ' the opening text and the allowance text, parsed and
                                            ' cut to time of day; the plain lun_ap1 value stored
                                            ' above is discarded.
                                            ap_1 = Format(DateTime.Parse(RestarHoras(rs.Fields("lun_ap1").Value.ToString, rs.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    ' The closing time is read last because the condition below
                                    ' needs both ap_1 and cie_1.
                                    If Not IsDBNull(rs.Fields("lun_ci1").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' If cie_1 stays at MinValue because lun_ci1 is null
                                            ' or midnight, any current time after 00:00:00
                                            ' compares greater, so cie_1 < hora_local_c holds and
                                            ' the window counts as closed.
                                            cie_1 = Format(DateTime.Parse(rs.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    'si el dia es uno, el activo 1 es igual a 1 boolean y la hora de apertura es mayor que la hora local es para fuera de apertura
                                    If IsDBNull(rs.Fields("lun_ap1").Value) OrElse Format(DateTime.Parse(rs.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") OrElse ap_1 > hora_local_c OrElse cie_1 < hora_local_c Then

                                        ' This is reached only when the condition above held. If
                                        ' activo2 is null, the exit below is never taken and the
                                        ' day returns True at once.
                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                ' Exit Try leaves only this day's Try, without
                                                ' returning, so the window 2 block decides. A time
                                                ' before the opening (ap_1 > hora_local_c) still
                                                ' returns True here, even with window 2 enabled.
                                                If cie_1 < hora_local_c Then
                                                    'no es fuera de apertura
                                                    Exit Try
                                                End If
                                            End If

                                        End If
                                        'es fuera de apertura
                                        rs.Close()
                                        ' The recordset is closed and released before every early
                                        ' Return, because those paths skip the shared cleanup at
                                        ' the end of the function.
                                        rs = Nothing
                                        Return True
                                    End If
                                    rs.Close()
                                    rs = Nothing
                                    Return False

                                Catch ex As Exception
                                    ' Err.Clear resets the VB Err object alongside this structured
                                    ' handler.
                                    Err.Clear()
                                    ' The message is logged with the window, weekday and both
                                    ' identifiers, and execution continues with the remaining
                                    ' checks and the window 2 block, so a failure here does not
                                    ' decide the result by itself.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Fuerta Apert - activo 1 - dia 1 - " & cuenta_m1 & " -  num_part: " & num_part_m1)
                                End Try
                            End If

                            ' Each dia test is a separate If and not an ElseIf; since dia holds
                            ' one value, at most one of the seven window 1 blocks runs.
                            If dia = 2 Then
                                '------------------------ACTIVO 1-------------------------------------------------------
                                Try
                                    If Not IsDBNull(rs.Fields("mar_ap1").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Tuesday uses the mar columns with the same steps as
                                            ' Monday: opening, then allowance, then closing.
                                            ap_1 = Format(DateTime.Parse(rs.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_mar").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' As on Monday, an allowance set for the day replaces
                                            ' ap_1 whether or not mar_ap1 was set.
                                            ap_1 = Format(DateTime.Parse(RestarHoras(rs.Fields("mar_ap1").Value.ToString, rs.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("mar_ci1").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cie_1 = Format(DateTime.Parse(rs.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' OrElse stops at the first operand that holds, so a null
                                    ' mar_ap1 makes the test hold without DateTime.Parse ever
                                    ' receiving the empty text from DBNull.ToString.
                                    ' Otherwise the test holds for a midnight opening, a
                                    ' time before ap_1 or a time after cie_1. Example: ap_1
                                    ' 08:00:00, cie_1 12:00:00 and 13:00:00 now make cie_1 <
                                    ' hora_local_c true.
                                    If IsDBNull(rs.Fields("mar_ap1").Value) OrElse Format(DateTime.Parse(rs.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") OrElse ap_1 > hora_local_c OrElse cie_1 < hora_local_c Then

                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                ' Continuing the example, with activo2 "True" the
                                                ' time 13:00:00 is past the 12:00:00 closing, so
                                                ' Exit Try passes control to window 2; with activo2
                                                ' off or null the same time returns True at once.
                                                If cie_1 < hora_local_c Then
                                                    'no es fuera de apertura
                                                    Exit Try
                                                End If
                                            End If

                                        End If
                                        'es fuera de apertura
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    End If
                                    rs.Close()
                                    rs = Nothing
                                    Return False

                                Catch ex As Exception
                                    Err.Clear()
                                    ' The logged context names the window and weekday, so errors
                                    ' from the fourteen near-identical blocks can be told apart in
                                    ' the log.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Fuerta Apert - activo 1 - dia 2 - " & cuenta_m1 & " -  num_part: " & num_part_m1)
                                End Try
                            End If

                            ' Wednesday repeats the window 1 logic with the mie columns.
                            If dia = 3 Then
                                '------------------------ACTIVO 1-------------------------------------------------------
                                Try
                                    If Not IsDBNull(rs.Fields("mie_ap1").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_1 = Format(DateTime.Parse(rs.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' The allowance column ret_ing_mie belongs to the day, not to
                                    ' a window; the window 2 block applies it again to mie_ap2.
                                    If Not IsDBNull(rs.Fields("ret_ing_mie").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_1 = Format(DateTime.Parse(RestarHoras(rs.Fields("mie_ap1").Value.ToString, rs.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("mie_ci1").Value) Then
                                        ' Unlike the other days, the stored text itself is
                                        ' compared with the formatted midnight string, so only a
                                        ' value whose text reads exactly 00:00:00 is skipped.
                                        If rs.Fields("mie_ci1").Value.ToString <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Parsing the raw text here still reduces any value
                                            ' that DateTime.Parse accepts, with or without a date
                                            ' part, to its time of day before it becomes cie_1.
                                            cie_1 = Format(DateTime.Parse(rs.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' When ret_ing_mie is set, ap_1 here is whatever RestarHoras
                                    ' produced rather than mie_ap1 itself, while the null and
                                    ' midnight tests in the same condition still read mie_ap1
                                    ' directly.
                                    If IsDBNull(rs.Fields("mie_ap1").Value) OrElse Format(DateTime.Parse(rs.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") OrElse ap_1 > hora_local_c OrElse cie_1 < hora_local_c Then

                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            ' activo2 is read again from the same row rather than
                                            ' from a saved flag, so it has the same value that the
                                            ' window 2 block tests later.
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                If cie_1 < hora_local_c Then
                                                    'no es fuera de apertura
                                                    Exit Try
                                                End If
                                            End If

                                        End If
                                        'es fuera de apertura
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    End If
                                    rs.Close()
                                    rs = Nothing
                                    Return False

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Fuerta Apert - activo 1 - dia 3 - " & cuenta_m1 & " -  num_part: " & num_part_m1)
                                End Try
                            End If

                            ' Thursday repeats the Monday logic with the jue columns; a rule
                            ' change has to be made in all seven window 1 blocks and all seven
                            ' window 2 blocks to keep the weekdays consistent.
                            If dia = 4 Then
                                '------------------------ACTIVO 1-------------------------------------------------------
                                Try
                                    If Not IsDBNull(rs.Fields("jue_ap1").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_1 = Format(DateTime.Parse(rs.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_jue").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' If jue_ap1 is null while ret_ing_jue is set,
                                            ' RestarHoras receives empty text for the opening; its
                                            ' result is parsed here, and a parse failure lands in
                                            ' the Catch below.
                                            ap_1 = Format(DateTime.Parse(RestarHoras(rs.Fields("jue_ap1").Value.ToString, rs.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("jue_ci1").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cie_1 = Format(DateTime.Parse(rs.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Midnight in jue_ap1 makes the whole condition hold, so the
                                    ' day counts as outside for window 1 unless the activo2 exit
                                    ' below applies.
                                    If IsDBNull(rs.Fields("jue_ap1").Value) OrElse Format(DateTime.Parse(rs.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") OrElse ap_1 > hora_local_c OrElse cie_1 < hora_local_c Then

                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                ' Without this exit, a time inside window 2, which
                                                ' lies after window 1's closing, would already be
                                                ' reported outside here before window 2 is looked
                                                ' at.
                                                If cie_1 < hora_local_c Then
                                                    'no es fuera de apertura
                                                    Exit Try
                                                End If
                                            End If
                                        End If
                                        'es fuera de apertura
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    End If
                                    rs.Close()
                                    rs = Nothing
                                    Return False

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Fuerta Apert - activo 1 - dia 4 - " & cuenta_m1 & " -  num_part: " & num_part_m1)
                                End Try
                            End If

                            ' Friday uses the vie columns with the same steps and rules as the
                            ' other weekdays.
                            If dia = 5 Then
                                '------------------------ACTIVO 1-------------------------------------------------------
                                Try
                                    If Not IsDBNull(rs.Fields("vie_ap1").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_1 = Format(DateTime.Parse(rs.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_vie").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_1 = Format(DateTime.Parse(RestarHoras(rs.Fields("vie_ap1").Value.ToString, rs.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("vie_ci1").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' A stored closing of exactly 00:00:00 is treated as
                                            ' not set, so a window cannot end at midnight; cie_1
                                            ' then keeps MinValue.
                                            cie_1 = Format(DateTime.Parse(rs.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' The comparisons are strict: at exactly ap_1 or exactly cie_1
                                    ' neither > nor < holds, so both boundary seconds count as
                                    ' inside. For example 12:00:00 now with vie_ci1 12:00:00 is
                                    ' still inside.
                                    If IsDBNull(rs.Fields("vie_ap1").Value) OrElse Format(DateTime.Parse(rs.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") OrElse ap_1 > hora_local_c OrElse cie_1 < hora_local_c Then

                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                ' The same exit applies on Friday: past the first
                                                ' closing with window 2 enabled, the decision moves
                                                ' to the vie_ap2 and vie_ci2 check.
                                                If cie_1 < hora_local_c Then
                                                    'no es fuera de apertura
                                                    Exit Try
                                                End If
                                            End If
                                        End If
                                        'es fuera de apertura
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    End If
                                    rs.Close()
                                    rs = Nothing
                                    Return False

                                Catch ex As Exception
                                    Err.Clear()
                                    ' Any failure in the Friday block is logged with dia 5 and
                                    ' leaves the result to the window 2 block or the final Return
                                    ' False.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Fuerta Apert - activo 1 - dia 5 - " & cuenta_m1 & " -  num_part: " & num_part_m1)
                                End Try
                            End If

                            ' Saturday (dia 6) uses the sab columns with rules identical to the
                            ' weekdays; the weekend has no special case.
                            If dia = 6 Then
                                '------------------------ACTIVO 1-------------------------------------------------------
                                Try
                                    If Not IsDBNull(rs.Fields("sab_ap1").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_1 = Format(DateTime.Parse(rs.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_sab").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_1 = Format(DateTime.Parse(RestarHoras(rs.Fields("sab_ap1").Value.ToString, rs.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("sab_ci1").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cie_1 = Format(DateTime.Parse(rs.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Example: sab_ap1 09:00:00 with no allowance and sab_ci1
                                    ' 13:00:00; at 08:30:00 ap_1 > hora_local_c holds, and since
                                    ' 13:00:00 is not before 08:30:00 the activo2 exit is not
                                    ' taken, so True is returned.
                                    If IsDBNull(rs.Fields("sab_ap1").Value) OrElse Format(DateTime.Parse(rs.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") OrElse ap_1 > hora_local_c OrElse cie_1 < hora_local_c Then

                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                If cie_1 < hora_local_c Then
                                                    'no es fuera de apertura
                                                    Exit Try
                                                End If
                                            End If
                                        End If
                                        'es fuera de apertura
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    End If
                                    rs.Close()
                                    rs = Nothing
                                    Return False

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Fuerta Apert - activo 1 - dia 6 - " & cuenta_m1 & " -  num_part: " & num_part_m1)
                                End Try
                            End If

                            ' Sunday is dia 7 under the Monday-first numbering, so it reads the
                            ' dom columns here.
                            If dia = 7 Then
                                '------------------------ACTIVO 1-------------------------------------------------------
                                Try
                                    If Not IsDBNull(rs.Fields("dom_ap1").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_1 = Format(DateTime.Parse(rs.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_dom").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_1 = Format(DateTime.Parse(RestarHoras(rs.Fields("dom_ap1").Value.ToString, rs.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("dom_ci1").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cie_1 = Format(DateTime.Parse(rs.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' The dom check has the same structure as every other day,
                                    ' including the OrElse that skips DateTime.Parse when
                                    ' dom_ap1 is null.
                                    If IsDBNull(rs.Fields("dom_ap1").Value) OrElse Format(DateTime.Parse(rs.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") OrElse ap_1 > hora_local_c OrElse cie_1 < hora_local_c Then

                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                If cie_1 < hora_local_c Then
                                                    'no es fuera de apertura
                                                    Exit Try
                                                End If
                                            End If
                                        End If
                                        'es fuera de apertura
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    End If
                                    rs.Close()
                                    rs = Nothing
                                    Return False

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Fuerta Apert - activo 1- dia 7 - " & cuenta_m1 & " -  num_part: " & num_part_m1)
                                End Try
                            End If

                        End If
                    End If
                    '-------------------------------segundo horario-----------------------------------------------------
                    '-------------------------------segundo horario-----------------------------------------------------
                    '-------------------------------segundo horario-----------------------------------------------------
                    If Not IsDBNull(rs.Fields("activo2").Value) Then
                        ' The window 2 block runs whenever activo2 is "True" and no window 1 block
                        ' has returned, including after a window 1 error or the Exit Try above.
                        ' Window 2 has no further fallback, so a match here always returns True.
                        If rs.Fields("activo2").Value.ToString = "True" Then
                            If dia = 1 Then
                                'si es el dia 1 (lunes
                                '------------------------ACTIVO 2-------------------------------------------------------
                                Try
                                    ' A window 2 opening time overwrites the ap_1 left by window 1
                                    ' only when lun_ap2 is set and not midnight.
                                    If Not IsDBNull(rs.Fields("lun_ap2").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_1 = Format(DateTime.Parse(rs.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_lun").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The same ret_ing_lun allowance is applied to lun_ap2
                                            ' as it was to lun_ap1, so one allowance value serves
                                            ' both windows of the day.
                                            ap_1 = Format(DateTime.Parse(RestarHoras(rs.Fields("lun_ap2").Value.ToString, rs.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("lun_ci2").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' If lun_ci2 is null or midnight, cie_1 still holds
                                            ' the lun_ci1 value from window 1, so window 2 is then
                                            ' tested against window 1's closing time.
                                            cie_1 = Format(DateTime.Parse(rs.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Example: lun_ap2 14:00:00 and lun_ci2 18:00:00 with no
                                    ' allowance; at 15:00:00 neither comparison holds and the
                                    ' function goes on to return False, while at 19:00:00 cie_1 <
                                    ' hora_local_c holds and True is returned.
                                    If IsDBNull(rs.Fields("lun_ap2").Value) OrElse Format(DateTime.Parse(rs.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") OrElse ap_1 > hora_local_c OrElse cie_1 < hora_local_c Then
                                        'es fuera de apertura
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    ' An error here is logged and the function moves on to the
                                    ' cleanup, so the day ends in False.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Fuerta Apert - activo 2 - dia 1 - " & cuenta_m1 & " -  num_part: " & num_part_m1)
                                End Try

                            End If

                            ' Tuesday's window 2 uses mar_ap2 and mar_ci2 together with the shared
                            ' ret_ing_mar allowance.
                            If dia = 2 Then
                                Try
                                    If Not IsDBNull(rs.Fields("mar_ap2").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_1 = Format(DateTime.Parse(rs.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_mar").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_1 = Format(DateTime.Parse(RestarHoras(rs.Fields("mar_ap2").Value.ToString, rs.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("mar_ci2").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cie_1 = Format(DateTime.Parse(rs.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' The same short-circuit OrElse applies here: a null mar_ap2
                                    ' makes the test hold before DateTime.Parse is reached, so
                                    ' it ends in True.
                                    If IsDBNull(rs.Fields("mar_ap2").Value) OrElse Format(DateTime.Parse(rs.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") OrElse ap_1 > hora_local_c OrElse cie_1 < hora_local_c Then
                                        'es fuera de apertura
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Fuerta Apert - activo 2 - dia 2 - " & cuenta_m1 & " -  num_part: " & num_part_m1)
                                End Try
                            End If

                            ' Wednesday's window 2 compares mie_ci2 in its formatted form, unlike
                            ' the raw text comparison used for mie_ci1 in window 1.
                            If dia = 3 Then
                                Try
                                    If Not IsDBNull(rs.Fields("mie_ap2").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_1 = Format(DateTime.Parse(rs.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_mie").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_1 = Format(DateTime.Parse(RestarHoras(rs.Fields("mie_ap2").Value.ToString, rs.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("mie_ci2").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cie_1 = Format(DateTime.Parse(rs.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' When both mie_ap2 and ret_ing_mie are unset, ap_1 still
                                    ' holds Wednesday's window 1 opening, or its
                                    ' allowance-adjusted value, from the block above.
                                    If IsDBNull(rs.Fields("mie_ap2").Value) OrElse Format(DateTime.Parse(rs.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") OrElse ap_1 > hora_local_c OrElse cie_1 < hora_local_c Then
                                        'es fuera de apertura
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Fuerta Apert - activo 2 - dia 3 - " & cuenta_m1 & " -  num_part: " & num_part_m1)
                                End Try
                            End If

                            ' Thursday's window 2 follows the same sequence with jue_ap2,
                            ' ret_ing_jue and jue_ci2.
                            If dia = 4 Then
                                Try
                                    If Not IsDBNull(rs.Fields("jue_ap2").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_1 = Format(DateTime.Parse(rs.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_jue").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_1 = Format(DateTime.Parse(RestarHoras(rs.Fields("jue_ap2").Value.ToString, rs.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("jue_ci2").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cie_1 = Format(DateTime.Parse(rs.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Reaching this test after the window 1 Exit Try means the
                                    ' time is already past jue_ci1, so only the window 2 bounds
                                    ' decide the result.
                                    If IsDBNull(rs.Fields("jue_ap2").Value) OrElse Format(DateTime.Parse(rs.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") OrElse ap_1 > hora_local_c OrElse cie_1 < hora_local_c Then
                                        'es fuera de apertura
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Fuerta Apert - activo 2 - dia 4 - " & cuenta_m1 & " -  num_part: " & num_part_m1)
                                End Try
                            End If

                            ' Friday's window 2 uses vie_ap2, ret_ing_vie and vie_ci2 in the same
                            ' order.
                            If dia = 5 Then
                                Try
                                    If Not IsDBNull(rs.Fields("vie_ap2").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_1 = Format(DateTime.Parse(rs.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_vie").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_1 = Format(DateTime.Parse(RestarHoras(rs.Fields("vie_ap2").Value.ToString, rs.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("vie_ci2").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cie_1 = Format(DateTime.Parse(rs.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Here too both boundary seconds count as inside, because the
                                    ' comparisons with ap_1 and cie_1 are strict.
                                    If IsDBNull(rs.Fields("vie_ap2").Value) OrElse Format(DateTime.Parse(rs.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") OrElse ap_1 > hora_local_c OrElse cie_1 < hora_local_c Then
                                        'es fuera de apertura
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Fuerta Apert - activo 2 - dia 5 - " & cuenta_m1 & " -  num_part: " & num_part_m1)
                                End Try
                            End If

                            ' Saturday's window 2 reads the sab_ap2, ret_ing_sab and sab_ci2
                            ' columns.
                            If dia = 6 Then
                                Try
                                    If Not IsDBNull(rs.Fields("sab_ap2").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_1 = Format(DateTime.Parse(rs.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_sab").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_1 = Format(DateTime.Parse(RestarHoras(rs.Fields("sab_ap2").Value.ToString, rs.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("sab_ci2").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cie_1 = Format(DateTime.Parse(rs.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If IsDBNull(rs.Fields("sab_ap2").Value) OrElse Format(DateTime.Parse(rs.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") OrElse ap_1 > hora_local_c OrElse cie_1 < hora_local_c Then
                                        'es fuera de apertura
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Fuerta Apert - activo 2 - dia 6 - " & cuenta_m1 & " -  num_part: " & num_part_m1)
                                End Try
                            End If

                            ' Sunday's window 2 closes the chain of checks; if nothing returned
                            ' True by this point, control reaches the cleanup and returns False.
                            If dia = 7 Then
                                Try
                                    If Not IsDBNull(rs.Fields("dom_ap2").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_1 = Format(DateTime.Parse(rs.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_dom").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_1 = Format(DateTime.Parse(RestarHoras(rs.Fields("dom_ap2").Value.ToString, rs.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("dom_ci2").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cie_1 = Format(DateTime.Parse(rs.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Example: dom_ap2 16:00:00 and dom_ci2 20:00:00 with no
                                    ' allowance; at 21:00:00 the closing comparison holds and True
                                    ' is returned.
                                    If IsDBNull(rs.Fields("dom_ap2").Value) OrElse Format(DateTime.Parse(rs.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") OrElse ap_1 > hora_local_c OrElse cie_1 < hora_local_c Then
                                        'es fuera de apertura
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Fuerta Apert - activo 2 - dia 7 - " & cuenta_m1 & " -  num_part: " & num_part_m1)
                                End Try
                            End If

                        End If
                    End If
                Catch ex As Exception
                    ' This outer handler of the row checks logs through eventlog_control rather
                    ' than errors_log, then falls through to the cleanup below and returns False.
                    Err.Clear()
                    eventlog_control.WriteEntry("Fuera de Apertura Total - " + ex.Message)
                End Try

            End If
            ' The recordset is still open here when no row matched or when no window returned
            ' True; the early returns have already closed their own.
            If rs IsNot Nothing Then
                ' State above zero means the recordset is open, so Close is skipped for one that
                ' never opened.
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If

            ' Reached when no row matched, when neither activo flag is "True", when the time lies
            ' inside an enabled window, or after an inner error was logged without any True
            ' return.
            Return False
        Catch ex As Exception
            ' If rs.Open itself failed, rs exists but its State is still zero, so only the
            ' reference is dropped.
            If rs IsNot Nothing Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            ' Errors outside the row checks, such as a failed query, are logged with the function
            ' name only.
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - fuera_apert")
            Err.Clear()
            ' A failure is reported as not outside hours, so the caller cannot tell it apart from
            ' an in-hours event.
            Return False
        End Try
    End Function

End Module
