' Runs an endless check of account opening and closing times against the current weekday, using
' the shared connection dbs for every query. Each pass first sets feriado by comparing every date
' in the feriado table with the date built from fecha_mon through fecha_format. It then works
' through the horario table one account row at a time, building up to two intervals per row from
' the weekday columns and their tolerance columns. For each interval, a positional string array
' goes to sin_apertura. Only after the whole table has been scanned does the pass pause and write
' the status flag to control_servicios. Times are carried as HH:mm:ss text that VB converts
' implicitly to Date, and nested Try blocks mean a bad value normally costs one interval or one
' row rather than the loop.
Partial Module control
    ''' <summary>
    ''' Polls forever: each pass checks today's holiday status, walks every schedule row, hands
    ''' today's expected times to sin_apertura, then marks the run in control_servicios. It returns
    ''' only when an exception escapes the per-row and per-section handlers, for example when the
    ''' horario query itself fails.
    ''' </summary>
    Friend Sub crt_aper_cie()
        ' rs2 is declared at Sub level rather than inside the loop so the outer Catch can still
        ' close it after an exception ends the polling loop.
        Dim rs2 As ADODB.Recordset, feriado As Boolean, rs_fer As ADODB.Recordset
        ' This Try spans the entire polling loop. Any exception that gets past the inner handlers
        ' ends up in its Catch, which cleans up and lets the Sub return. Examples are a failing
        ' rs2.MoveNext, rs2.Close or recordset creation for the status check.
        Try
            ' The only way out of this loop is an exception reaching the outer Catch. Every pass
            ' re-reads both tables, so edits to holidays or schedules take effect on the next pass
            ' without a restart.
            While (1)
                ' This Try isolates the holiday query. If Open itself throws, feriado stays False
                ' for this pass because it was reset just below, and the schedule scan still runs.
                Try
                    ' Reset on every pass so yesterday's holiday does not carry over once the date
                    ' changes.
                    feriado = False
                    ' A new recordset object is created on every pass. The one from the previous
                    ' pass was closed and released at the end of its scan or in the Catch of this
                    ' section.
                    rs_fer = New ADODB.Recordset
                    ' Every column of every holiday row is fetched, but only fecha_fer is read
                    ' from it. The recordset is read-only, so the holiday scan never writes to the
                    ' table.
                    rs_fer.Open("select * from feriado", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    ' Every holiday row is compared. There is no early exit on a match, so the
                    ' cost grows with the size of the feriado table.
                    While rs_fer.EOF = False
                        ' These locals are initialised on each iteration. A VB local declared
                        ' inside a loop without an initializer would otherwise keep the previous
                        ' row's value.
                        Dim fech_fer As Date = Nothing
                        ' fech_mon is rebuilt for every holiday row from fecha_mon. If that date
                        ' cannot be parsed, fech_mon stays Nothing and no holiday row can match,
                        ' so feriado stays False for the pass.
                        Dim fech_mon As Date = Nothing
                        ' Both sides go through the same fecha_format, Date.Parse and ShortDate
                        ' steps. FormatDateTime returns a String, which VB converts back to a Date
                        ' on assignment, so each value ends up at midnight of its calendar day.
                        Try
                            ' ShortDate drops the time of day, so only calendar dates are
                            ' compared. For example, a holiday stored at 08:00 on a given day
                            ' still matches any time on that day.
                            fech_fer = FormatDateTime(Date.Parse(fecha_format(rs_fer("fecha_fer").Value.ToString)), DateFormat.ShortDate)
                            ' If fech_fer parsed but this line throws, fech_mon keeps its Nothing
                            ' value. The comparison below is then False for this row, because
                            ' fech_fer holds a real date and is not equal to the default.
                            fech_mon = FormatDateTime(Date.Parse(fecha_format(fecha_mon)), DateFormat.ShortDate)
                        Catch ex As Exception
                            ' A row whose date cannot be parsed is skipped silently and the
                            ' remaining holidays are still checked.
                            Err.Clear()
                        End Try
                        ' The comparison has its own Try so that an unexpected failure while
                        ' comparing is logged with both dates. Parse failures in the previous Try
                        ' are only cleared.
                        Try
                            ' Nothing for a Date is the type's default value, midnight on 1
                            ' January of year 1. The first test therefore excludes rows whose date
                            ' never parsed, and AndAlso stops there, so such a row is never
                            ' compared with fech_mon.
                            If fech_fer <> Nothing AndAlso fech_fer = fech_mon Then
                                ' Once set, feriado stays True for the whole pass. A later
                                ' non-matching row never clears it.
                                feriado = True
                            End If
                        Catch ex As Exception
                            ' Err.Clear resets the VB Err object, which a Catch block fills with
                            ' the caught exception. Clearing it keeps a later check of Err.Number
                            ' from seeing this already-handled error.
                            Err.Clear()
                            ' The log text concatenates both Date values, which VB turns into
                            ' strings in the current culture's format. A value that never parsed
                            ' appears as the default date.
                            errors_log(ex.Message, "Servicio Control - control - Ctr_apr_cie - Feriado - Fecha: " & fech_fer & " - fecha_mon: " & fech_mon)
                        End Try
                        ' MoveNext is outside the per-row Try blocks. A failure while advancing
                        ' therefore lands in the section Catch and ends the holiday scan for this
                        ' pass, keeping whatever feriado value was reached.
                        rs_fer.MoveNext()
                    End While
                    ' Close is called only while State is non-zero, because ADO raises an error
                    ' when Close is called on a recordset that is already closed.
                    If rs_fer Is Nothing = False Then
                        If rs_fer.State > 0 Then rs_fer.Close()
                        ' Dropping the reference after Close means the next pass always starts
                        ' from a fresh recordset, and the Catch below finds Nothing if nothing
                        ' more was opened.
                        rs_fer = Nothing
                    End If
                Catch ex As Exception
                    ' A failure here keeps any holiday match already found in this pass, and the
                    ' schedule check below still runs.
                    Err.Clear()
                    ' The failure may have come before or after Open succeeded. If Open failed,
                    ' State is 0, so Close is skipped and only the reference is cleared.
                    If rs_fer Is Nothing = False Then
                        If rs_fer.State > 0 Then rs_fer.Close()
                        rs_fer = Nothing
                    End If
                    ' The tag ending in "1 Feriado" distinguishes a holiday-scan failure from the
                    ' "ctr_aper_cie 2" entry written when the whole polling loop stops.
                    errors_log(ex.Message, "Servicio Control - control - ctr_aper_cie 1 Feriado ")
                End Try
                ' With Monday as the first day, Weekday returns Monday=1 through Sunday=7. The
                ' .NET DayOfWeek values for Monday through Saturday are also 1 to 6, so those
                ' comparisons line up. DayOfWeek.Sunday is 0, which is why the Sunday blocks test
                ' the literal 7. Worked example: on a Wednesday today_w is 3, equal to
                ' DayOfWeek.Wednesday.
                Dim today_w As Integer = Weekday(Now(), FirstDayOfWeek.Monday)
                ' The round trip through UTC lands back on local time, so hora is the current
                ' local clock time. It is compared below against second-interval opening times.
                Dim hora As Date = FormatDateTime(Now().ToUniversalTime.ToLocalTime, DateFormat.LongTime)
                ' Midnight acts as the marker for an unused time slot. Any opening or closing
                ' stored as 00:00:00 is treated as not configured.
                Dim tiempo As Date = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                ' rs2 receives a new recordset on every pass. The previous one was closed and set
                ' to Nothing after its scan, so the outer Catch only has something to close while
                ' a scan is in progress.
                rs2 = New ADODB.Recordset
                ' This Open is not inside the per-row Try. If the query fails, the outer Catch
                ' ends the whole polling loop, not just this pass.
                rs2.Open("select * from horario", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' These are declared once per pass but reset at the top of every row, so one
                ' account's times never leak into the next account's call.
                Dim hora_cierre As Date, Hora_ciere_desdoble As Date, hora_apertura As Date, Hora_aper_desdoble As Date, hora_apertura_num = 0
                ' hora_cierre_num is declared without As. Its type therefore follows the project's
                ' Option Infer setting, and it only ever holds 0 or a Val result before being
                ' passed through Str.
                Dim hora_cierre_num = 0
                ' Each iteration handles one account row. An empty horario table skips this loop
                ' entirely, and the pass goes straight to the one-second pause and the status
                ' update.
                While rs2.EOF = False
                    ' This is the row-level Try. Anything the day handlers let through, such as a
                    ' failing event-log write inside one of their Catch blocks, abandons only the
                    ' rest of this row. The loop still pauses and moves on.
                    Try
                        ' Nothing is the default Date. Any field left unset for this row reaches
                        ' sin_apertura as that default formatted as a time.
                        hora_cierre = Nothing
                        Hora_ciere_desdoble = Nothing
                        hora_apertura = Nothing
                        Hora_aper_desdoble = Nothing
                        ' The numeric columns are reset as well, because the reads below assign
                        ' them only when the column holds a non-empty value.
                        hora_apertura_num = 0
                        ' A NULL or empty apertura value leaves hora_apertura_num at 0. Val also
                        ' yields 0 for text with no leading digits.
                        If Not IsDBNull(rs2("apertura").Value) Then
                            ' The column is read twice, once for the empty test and once for Val.
                            ' Val ignores spaces and stops at the first character that cannot be
                            ' part of a number, so "15 min" gives 15 and "8.5" gives 8.5.
                            If rs2("apertura").Value.ToString <> "" Then hora_apertura_num = Val(rs2("apertura").Value.ToString)
                        End If
                        ' hora_cierre_num follows the same rule as hora_apertura_num, taken from
                        ' the cierre column. Neither value takes part in any time calculation
                        ' here; both are only passed on.
                        hora_cierre_num = 0
                        If Not IsDBNull(rs2("cierre").Value) Then
                            If rs2("cierre").Value.ToString <> "" Then hora_cierre_num = Val(rs2("cierre").Value.ToString)
                        End If
                        'aper cierre primer intervalo
                        'Lunes
                        If Not IsDBNull(rs2("activo1").Value) Then
                            ' The flag enables the interval only when it reads exactly "True",
                            ' which is what a Boolean field gives from ToString. NULL or any other
                            ' text leaves the interval off.
                            If rs2("activo1").Value.ToString = "True" Then
                                ' This Try belongs to Monday's first interval only. Its handler,
                                ' tagged "dia 1", catches whatever escapes the inner Try blocks of
                                ' the Monday block.
                                Try
                                    ' Only the block for today's weekday runs. The six other day
                                    ' blocks are skipped for this row on this pass.
                                    If today_w = DayOfWeek.Monday Then
                                        ' This is the opening part of Monday's first interval. It
                                        ' reads lun_ap1 and its tolerance column ret_ing_lun.
                                        Try
                                            ' A NULL opening goes to the outer Else branch, which
                                            ' sets hora_apertura explicitly to the midnight
                                            ' marker.
                                            If Not IsDBNull(rs2("lun_ap1").Value) Then
                                                ' A stored 00:00:00 means no opening in this slot.
                                                ' The Else branches below set hora_apertura to
                                                ' midnight explicitly.
                                                If Format(Date.Parse(rs2("lun_ap1").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                    ' The stored value is parsed and reduced to
                                                    ' HH:mm:ss, then converted back to a Date on
                                                    ' assignment. For example, a stored 08:30 becomes
                                                    ' the text "08:30:00", and hora_apertura holds 08:30
                                                    ' on the default date, so any date part stored with
                                                    ' the time is discarded.
                                                    hora_apertura = Format(Date.Parse(rs2("lun_ap1").Value.ToString), "HH:mm:ss")
                                                    ' Tolerance rule for the opening: NULL or empty
                                                    ' leaves Hora_aper_desdoble at its row-start
                                                    ' default. 00:00:00 makes it equal to the opening.
                                                    ' Any other value derives it through RestarHoras_sap
                                                    ' from the opening and the tolerance.
                                                    If Not IsDBNull(rs2("ret_ing_lun").Value) Then
                                                        ' An empty tolerance string is handled like NULL.
                                                        ' Hora_aper_desdoble is only changed when the
                                                        ' tolerance has content.
                                                        If rs2("ret_ing_lun").Value.ToString <> "" Then
                                                            ' The zero test compares text, not dates. A
                                                            ' tolerance stored as 00:15 formats to "00:15:00",
                                                            ' which differs from "00:00:00", so the derived
                                                            ' opening comes from RestarHoras_sap.
                                                            If Format(Date.Parse(rs2("ret_ing_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                                ' RestarHoras_sap receives the raw field text, not
                                                                ' the formatted values. If its result cannot be
                                                                ' parsed, the opening Catch runs after hora_apertura
                                                                ' has already been set, and Hora_aper_desdoble keeps
                                                                ' its row-start default.
                                                                Hora_aper_desdoble = Format(Date.Parse(RestarHoras_sap(rs2("lun_ap1").Value.ToString, rs2("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                                            Else
                                                                ' With a zero tolerance the derived opening equals
                                                                ' the opening, so sin_apertura receives the same
                                                                ' time in both slots.
                                                                Hora_aper_desdoble = hora_apertura
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    ' A stored midnight opening is replaced by the
                                                    ' explicit marker. Midnight and not-configured then
                                                    ' produce the same formatted time in the array.
                                                    hora_apertura = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                                End If
                                            Else
                                                hora_apertura = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                            End If
                                        Catch ex As Exception
                                            ' A parse failure in the opening fields is swallowed.
                                            ' The closing and dispatch steps still run with
                                            ' whatever opening values were set before the failure.
                                            Err.Clear()
                                        End Try
                                        ' On Monday the closing is read outside its own Try. A
                                        ' parse failure here jumps to the Monday handler, which
                                        ' logs "dia 1" and skips the Monday dispatch for this row.
                                        If Not IsDBNull(rs2("lun_ci1").Value) Then
                                            ' The closing is tested against the midnight marker
                                            ' just as the opening is. A closing stored as 00:00:00
                                            ' is treated as not set, so it gets the marker rather
                                            ' than being used as a time.
                                            If Format(Date.Parse(rs2("lun_ci1").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                ' hora_cierre is set before the tolerance is read so
                                                ' that the zero-tolerance branch further in can copy
                                                ' it.
                                                hora_cierre = Format(Date.Parse(rs2("lun_ci1").Value.ToString), "HH:mm:ss")
                                                ' Tolerance rule for the closing mirrors the
                                                ' opening: NULL or empty leaves the default,
                                                ' 00:00:00 copies the closing, and any other value
                                                ' is combined through sumar_horas_horario.
                                                If Not IsDBNull(rs2("ret_sal_lun").Value) Then
                                                    If rs2("ret_sal_lun").Value.ToString <> "" Then
                                                        ' The zero-tolerance test for the closing also
                                                        ' compares formatted text, so "00:00:00" means the
                                                        ' closing is used unchanged.
                                                        If Format(Date.Parse(rs2("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                            ' Only Monday's first interval keeps the combined
                                                            ' closing in a separate String and parses it in its
                                                            ' own Try. The other blocks parse the
                                                            ' sumar_horas_horario result inline.
                                                            Dim hora_retorno As String
                                                            ' sumar_horas_horario receives the raw text of
                                                            ' lun_ci1 and ret_sal_lun, in that order.
                                                            hora_retorno = sumar_horas_horario(rs2("lun_ci1").Value.ToString, rs2("ret_sal_lun").Value.ToString)
                                                            Try
                                                                ' If the combined string does not parse,
                                                                ' Hora_ciere_desdoble keeps its row-start default
                                                                ' rather than stopping the row.
                                                                Hora_ciere_desdoble = FormatDateTime(Date.Parse(hora_retorno).ToUniversalTime.ToLocalTime, DateFormat.LongTime)
                                                            Catch ex As Exception
                                                                Err.Clear()
                                                            End Try
                                                        Else
                                                            ' With zero tolerance the derived closing equals the
                                                            ' closing itself.
                                                            Hora_ciere_desdoble = hora_cierre
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                ' For a closing stored as midnight, hora_cierre gets
                                                ' the marker and Hora_ciere_desdoble keeps its
                                                ' row-start default.
                                                hora_cierre = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                            End If
                                        Else
                                            ' A NULL closing is treated the same as a midnight
                                            ' closing.
                                            hora_cierre = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                        End If
                                        ' This Try guards only the decision whether to skip
                                        ' straight to the second interval. It does not guard the
                                        ' dispatch that follows.
                                        Try
                                            ' If the account has a second interval and that
                                            ' interval's opening is already past, first-interval
                                            ' dispatch is skipped and control jumps straight to
                                            ' the second interval. Before that time, the first
                                            ' interval is dispatched here and the second one as
                                            ' well after siguiente2.
                                            If rs2("activo2").Value.ToString = "True" Then
                                                If Not IsDBNull(rs2("lun_ap2").Value) Then
                                                    ' A second opening stored at midnight counts as not
                                                    ' set, so it never triggers the jump.
                                                    If Format(Date.Parse(rs2("lun_ap2").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                        ' Both sides hold only a time of day, so this
                                                        ' compares clock times. For example, a second
                                                        ' opening of 15:00 checked at 16:10 jumps, while at
                                                        ' 14:59 it does not.
                                                        If Format(Date.Parse(rs2("lun_ap2").Value.ToString), "HH:mm:ss") < hora Then
                                                            ' VB allows GoTo to leave the enclosing Try blocks.
                                                            ' The jump skips only the Monday first-interval
                                                            ' dispatch, and the second-interval code then
                                                            ' recomputes the times starting from whatever this
                                                            ' block left in the shared variables.
                                                            GoTo siguiente2
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Catch ex As Exception
                                            ' A failure in the second-interval check is ignored
                                            ' and the first interval is still dispatched.
                                            Err.Clear()
                                        End Try
                                        Try
                                            ' The 12 slots are positional, so every call must keep
                                            ' the same order: account, partition, account name,
                                            ' partition number, opening, closing, the two numeric
                                            ' columns, the two tolerance-adjusted times, the
                                            ' holiday flag, and a final Nothing. Str puts a
                                            ' leading space before non-negative numbers, so 15 is
                                            ' passed as " 15". The Boolean feriado becomes "True"
                                            ' or "False". The Monday block formats times with
                                            ' LongTime, which follows the machine's regional time
                                            ' format, whereas the other days pass HH:mm:ss.
                                            sin_apertura(New String() {rs2("cuenta_mst").Value.ToString, rs2("particion").Value.ToString, rs2("nom_cuenta").Value.ToString, rs2("num_part").Value.ToString, FormatDateTime(hora_apertura, DateFormat.LongTime), FormatDateTime(hora_cierre, DateFormat.LongTime), Str(hora_apertura_num), Str(hora_cierre_num), FormatDateTime(Hora_aper_desdoble, DateFormat.LongTime), FormatDateTime(Hora_ciere_desdoble, DateFormat.LongTime), feriado, Nothing})
                                        Catch ex As Exception
                                            ' A failure inside sin_apertura affects only this
                                            ' account and this interval. The row continues with
                                            ' the second interval.
                                            Err.Clear()
                                        End Try
                                    End If
                                Catch ex As Exception
                                    ' This handler catches whatever the inner Trys of the Monday
                                    ' block let through, including the unguarded closing read.
                                    Err.Clear()
                                    ' The Monday first-interval handler writes only to errors_log.
                                    ' The handlers of the other days, and of both intervals, also
                                    ' write an event-log entry.
                                    errors_log(ex.Message, "Servicio Control - control - Crt_apr_cie activo 1 - dia 1")
                                End Try
                                ' Tuesday's first interval follows Monday's pattern, with two
                                ' differences: the closing read has its own Try, and all four
                                ' times in the array are formatted as HH:mm:ss.
                                Try
                                    'Martes
                                    If today_w = DayOfWeek.Tuesday Then
                                        ' The opening comes from mar_ap1, with tolerance
                                        ' ret_ing_mar.
                                        Try
                                            If Not IsDBNull(rs2("mar_ap1").Value) Then
                                                If Format(Date.Parse(rs2("mar_ap1").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                    hora_apertura = Format(Date.Parse(rs2("mar_ap1").Value.ToString), "HH:mm:ss")
                                                    If Not IsDBNull(rs2("ret_ing_mar").Value) Then
                                                        If rs2("ret_ing_mar").Value.ToString <> "" Then
                                                            If Format(Date.Parse(rs2("ret_ing_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00: 00:00"), "HH:mm:ss") Then
                                                                ' As on Monday, RestarHoras_sap's result is parsed
                                                                ' and cut to HH:mm:ss before it is stored.
                                                                Hora_aper_desdoble = Format(Date.Parse(RestarHoras_sap(rs2("mar_ap1").Value.ToString, rs2("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                                            Else
                                                                Hora_aper_desdoble = hora_apertura
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    hora_apertura = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                                End If
                                            Else
                                                hora_apertura = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        ' Because the closing has its own Try here, a bad mar_ci1
                                        ' or ret_sal_mar value is cleared without skipping the
                                        ' Tuesday jump test and dispatch.
                                        Try
                                            If Not IsDBNull(rs2("mar_ci1").Value) Then
                                                ' A midnight mar_ci1 goes to the Else branch and is
                                                ' stored as the marker, as on Monday.
                                                If Format(Date.Parse(rs2("mar_ci1").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                    hora_cierre = Format(Date.Parse(rs2("mar_ci1").Value.ToString), "HH:mm:ss")
                                                    If Not IsDBNull(rs2("ret_sal_mar").Value) Then
                                                        If rs2("ret_sal_mar").Value.ToString <> "" Then
                                                            If Format(Date.Parse(rs2("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                                ' Here the combined closing goes through a single
                                                                ' Format with no separate Try. A parse failure falls
                                                                ' to the enclosing Catch and leaves the previous
                                                                ' value.
                                                                Hora_ciere_desdoble = Format(Date.Parse(sumar_horas_horario(rs2("mar_ci1").Value.ToString, rs2("ret_sal_mar").Value.ToString)), "HH:mm:ss")
                                                            Else
                                                                Hora_ciere_desdoble = hora_cierre
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    hora_cierre = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                                End If
                                            Else
                                                hora_cierre = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        ' This is the jump test for Tuesday, based on mar_ap2. Its
                                        ' failures are cleared without logging, and the first
                                        ' interval is then dispatched.
                                        Try
                                            If rs2("activo2").Value.ToString = "True" Then
                                                If Not IsDBNull(rs2("mar_ap2").Value) Then
                                                    If Format(Date.Parse(rs2("mar_ap2").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                        ' Worked case: with mar_ap2 at 13:00 and the pass
                                                        ' running at 13:00:05, the stored time is earlier
                                                        ' than hora. Tuesday's first interval is then not
                                                        ' dispatched on this pass, and control moves to
                                                        ' siguiente2.
                                                        If Format(Date.Parse(rs2("mar_ap2").Value.ToString), "HH:mm:ss") < hora Then
                                                            GoTo siguiente2
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        Try
                                            ' The Tuesday dispatch puts the first interval's
                                            ' times, as HH:mm:ss text, into slots 5, 6, 9 and 10
                                            ' of the array. A midnight marker or an unset time
                                            ' appears as "00:00:00".
                                            sin_apertura(New String() {rs2("cuenta_mst").Value.ToString, rs2("particion").Value.ToString, rs2("nom_cuenta").Value.ToString, rs2("num_part").Value.ToString, Format(hora_apertura, "HH:mm:ss"), Format(hora_cierre, "HH:mm:ss"), Str(hora_apertura_num), Str(hora_cierre_num), Format(Hora_aper_desdoble, "HH:mm:ss"), Format(Hora_ciere_desdoble, "HH:mm:ss"), feriado, Nothing})
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' The day handler logs through errors_log first, so the error
                                    ' is recorded even if the event-log write that follows throws.
                                    errors_log(ex.Message, "Servicio Control - control - Crt_apr_cie activo 1 - dia 2")
                                    ' The event log entry reads the row's cuenta_mst again. If
                                    ' that read throws, the exception goes to the row-level Catch
                                    ' and the rest of this row is skipped.
                                    eventlog_control.WriteEntry(rs2("cuenta_mst").Value.ToString & " Servicio Control - control - Crt_apr_cie activo 1 - dia 2 " & ex.Message)
                                End Try
                                ' Wednesday's first interval differs from the other days: its
                                ' opening and closing reads have no Else branches. A NULL or
                                ' midnight value therefore leaves hora_apertura or hora_cierre at
                                ' the row-start default instead of setting the marker.
                                Try
                                    'Miercoles
                                    If today_w = DayOfWeek.Wednesday Then
                                        Try
                                            ' If mie_ap1 is NULL or midnight, hora_apertura stays
                                            ' Nothing. Formatted with HH:mm:ss, that gives
                                            ' "00:00:00", the same text the explicit marker
                                            ' produces on other days.
                                            If Not IsDBNull(rs2("mie_ap1").Value) Then
                                                If Format(Date.Parse(rs2("mie_ap1").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                    hora_apertura = Format(Date.Parse(rs2("mie_ap1").Value.ToString), "HH:mm:ss")
                                                    If Not IsDBNull(rs2("ret_ing_mie").Value) Then
                                                        If rs2("ret_ing_mie").Value.ToString <> "" Then
                                                            If Format(Date.Parse(rs2("ret_ing_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                                ' The opening tolerance for Wednesday comes from
                                                                ' ret_ing_mie and goes through RestarHoras_sap with
                                                                ' the raw mie_ap1 text.
                                                                Hora_aper_desdoble = Format(Date.Parse(RestarHoras_sap(rs2("mie_ap1").Value.ToString, rs2("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                                            Else
                                                                Hora_aper_desdoble = hora_apertura
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If

                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        ' The closing of Wednesday's first interval is built from
                                        ' mie_ci1 and ret_sal_mie in its own Try.
                                        Try
                                            ' With no Else branch, a NULL or midnight mie_ci1
                                            ' leaves hora_cierre at its default, which still
                                            ' formats as "00:00:00" in the array.
                                            If Not IsDBNull(rs2("mie_ci1").Value) Then
                                                If Format(Date.Parse(rs2("mie_ci1").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                    hora_cierre = Format(Date.Parse(rs2("mie_ci1").Value.ToString), "HH:mm:ss")
                                                    If Not IsDBNull(rs2("ret_sal_mie").Value) Then
                                                        If rs2("ret_sal_mie").Value.ToString <> "" Then
                                                            If Format(Date.Parse(rs2("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                                ' The combined closing is parsed inline. If parsing
                                                                ' fails, this Try's Catch leaves Hora_ciere_desdoble
                                                                ' at its previous value.
                                                                Hora_ciere_desdoble = Format(Date.Parse(sumar_horas_horario(rs2("mie_ci1").Value.ToString, rs2("ret_sal_mie").Value.ToString)), "HH:mm:ss")
                                                            Else
                                                                Hora_ciere_desdoble = hora_cierre
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If

                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        ' This is the jump test for Wednesday, based on mie_ap2.
                                        ' Once its opening has passed, Wednesday's first-interval
                                        ' dispatch is skipped.
                                        Try
                                            If rs2("activo2").Value.ToString = "True" Then
                                                If Not IsDBNull(rs2("mie_ap2").Value) Then
                                                    If Format(Date.Parse(rs2("mie_ap2").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                        If Format(Date.Parse(rs2("mie_ap2").Value.ToString), "HH:mm:ss") < hora Then
                                                            GoTo siguiente2
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        Try
                                            ' The Wednesday dispatch uses the same twelve slots,
                                            ' in the same order, as every other call in this Sub.
                                            sin_apertura(New String() {rs2("cuenta_mst").Value.ToString, rs2("particion").Value.ToString, rs2("nom_cuenta").Value.ToString, rs2("num_part").Value.ToString, Format(hora_apertura, "HH:mm:ss"), Format(hora_cierre, "HH:mm:ss"), Str(hora_apertura_num), Str(hora_cierre_num), Format(Hora_aper_desdoble, "HH:mm:ss"), Format(Hora_ciere_desdoble, "HH:mm:ss"), feriado, Nothing})
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' The tag "dia 3" marks failures in Wednesday's first interval
                                    ' in errors_log and in the event log.
                                    errors_log(ex.Message, "Servicio Control - control - Crt_apr_cie activo 1 - dia 3")
                                    eventlog_control.WriteEntry(rs2("cuenta_mst").Value.ToString & " Servicio Control - control - Crt_apr_cie activo 1 - dia 3 " & ex.Message)
                                End Try
                                ' Thursday's first interval is handled in this Try. today_w is 4
                                ' on Thursdays, which equals DayOfWeek.Thursday.
                                Try
                                    'Jueves
                                    If today_w = DayOfWeek.Thursday Then
                                        ' The opening of Thursday's first interval comes from
                                        ' jue_ap1, with tolerance ret_ing_jue.
                                        Try
                                            If Not IsDBNull(rs2("jue_ap1").Value) Then
                                                If Format(Date.Parse(rs2("jue_ap1").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                    hora_apertura = Format(Date.Parse(rs2("jue_ap1").Value.ToString), "HH:mm:ss")
                                                    If Not IsDBNull(rs2("ret_ing_jue").Value) Then
                                                        If rs2("ret_ing_jue").Value.ToString <> "" Then
                                                            If Format(Date.Parse(rs2("ret_ing_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                                ' Thursday's first interval stores RestarHoras_sap's
                                                                ' result as returned, without the Date.Parse and
                                                                ' HH:mm:ss step used on the other days. The
                                                                ' conversion to Date is left to VB's implicit
                                                                ' conversion.
                                                                Hora_aper_desdoble = RestarHoras_sap(rs2("jue_ap1").Value.ToString, rs2("ret_ing_jue").Value.ToString)
                                                            Else
                                                                Hora_aper_desdoble = hora_apertura
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    hora_apertura = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                                End If
                                            Else
                                                hora_apertura = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        ' The closing of Thursday's first interval comes from
                                        ' jue_ci1 and ret_sal_jue in its own Try.
                                        Try
                                            If Not IsDBNull(rs2("jue_ci1").Value) Then
                                                If Format(Date.Parse(rs2("jue_ci1").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                    hora_cierre = Format(Date.Parse(rs2("jue_ci1").Value.ToString), "HH:mm:ss")
                                                    If Not IsDBNull(rs2("ret_sal_jue").Value) Then
                                                        If rs2("ret_sal_jue").Value.ToString <> "" Then
                                                            If Format(Date.Parse(rs2("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                                ' sumar_horas_horario's result is also assigned
                                                                ' directly here. If it cannot be converted to a
                                                                ' Date, this Try's Catch runs and
                                                                ' Hora_ciere_desdoble keeps its earlier value.
                                                                Hora_ciere_desdoble = sumar_horas_horario(rs2("jue_ci1").Value.ToString, rs2("ret_sal_jue").Value.ToString)
                                                            Else
                                                                Hora_ciere_desdoble = hora_cierre
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    hora_cierre = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                                End If
                                            Else
                                                hora_cierre = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        ' This is the jump test for Thursday, based on jue_ap2. It
                                        ' applies the same midnight and clock-time rules as the
                                        ' other days.
                                        Try
                                            If rs2("activo2").Value.ToString = "True" Then
                                                If Not IsDBNull(rs2("jue_ap2").Value) Then
                                                    If Format(Date.Parse(rs2("jue_ap2").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                        If Format(Date.Parse(rs2("jue_ap2").Value.ToString), "HH:mm:ss") < hora Then
                                                            GoTo siguiente2
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        Try
                                            ' The Thursday dispatch passes the derived times after
                                            ' HH:mm:ss formatting, whatever form the helper
                                            ' functions returned.
                                            sin_apertura(New String() {rs2("cuenta_mst").Value.ToString, rs2("particion").Value.ToString, rs2("nom_cuenta").Value.ToString, rs2("num_part").Value.ToString, Format(hora_apertura, "HH:mm:ss"), Format(hora_cierre, "HH:mm:ss"), Str(hora_apertura_num), Str(hora_cierre_num), Format(Hora_aper_desdoble, "HH:mm:ss"), Format(Hora_ciere_desdoble, "HH:mm:ss"), feriado, Nothing})
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' The tag "dia 4" identifies Thursday's first interval. The
                                    ' event-log entry that follows also carries both derived
                                    ' times.
                                    errors_log(ex.Message, "Servicio Control - control - Crt_apr_cie activo 1 - dia 4")
                                    ' This entry also records both tolerance-adjusted times, to
                                    ' help trace values that failed conversion on Thursdays.
                                    eventlog_control.WriteEntry(rs2("cuenta_mst").Value.ToString & " Servicio Control - control - Crt_apr_cie activo 1 - dia 4 " & ex.Message & " - " & Hora_aper_desdoble & " - " & Hora_ciere_desdoble)
                                End Try
                                ' Friday's first interval has the same structure as Tuesday's:
                                ' separate Try blocks for the opening, the closing, the jump test
                                ' and the dispatch.
                                Try
                                    'Viernes
                                    If today_w = DayOfWeek.Friday Then
                                        Try
                                            ' The opening comes from vie_ap1. NULL or midnight
                                            ' stores the marker.
                                            If Not IsDBNull(rs2("vie_ap1").Value) Then
                                                If Format(Date.Parse(rs2("vie_ap1").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                    hora_apertura = Format(Date.Parse(rs2("vie_ap1").Value.ToString), "HH:mm:ss")
                                                    If Not IsDBNull(rs2("ret_ing_vie").Value) Then
                                                        If rs2("ret_ing_vie").Value.ToString <> "" Then
                                                            If Format(Date.Parse(rs2("ret_ing_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                                ' The tolerance column for Friday openings is
                                                                ' ret_ing_vie. The helper's result is parsed and cut
                                                                ' to HH:mm:ss.
                                                                Hora_aper_desdoble = Format(Date.Parse(RestarHoras_sap(rs2("vie_ap1").Value.ToString, rs2("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                                            Else
                                                                Hora_aper_desdoble = hora_apertura
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    hora_apertura = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                                End If
                                            Else
                                                hora_apertura = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        ' The closing of Friday's first interval comes from
                                        ' vie_ci1 and ret_sal_vie.
                                        Try
                                            If Not IsDBNull(rs2("vie_ci1").Value) Then
                                                If Format(Date.Parse(rs2("vie_ci1").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                    hora_cierre = Format(Date.Parse(rs2("vie_ci1").Value.ToString), "HH:mm:ss")
                                                    If Not IsDBNull(rs2("ret_sal_vie").Value) Then
                                                        If rs2("ret_sal_vie").Value.ToString <> "" Then
                                                            If Format(Date.Parse(rs2("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                                Hora_ciere_desdoble = Format(Date.Parse(sumar_horas_horario(rs2("vie_ci1").Value.ToString, rs2("ret_sal_vie").Value.ToString)), "HH:mm:ss")
                                                            Else
                                                                Hora_ciere_desdoble = hora_cierre
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    hora_cierre = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                                End If
                                            Else
                                                hora_cierre = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        ' This is the jump test for Friday, based on vie_ap2.
                                        Try
                                            If rs2("activo2").Value.ToString = "True" Then
                                                If Not IsDBNull(rs2("vie_ap2").Value) Then
                                                    If Format(Date.Parse(rs2("vie_ap2").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                        If Format(Date.Parse(rs2("vie_ap2").Value.ToString), "HH:mm:ss") < hora Then
                                                            GoTo siguiente2
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        Try
                                            ' This is the Friday dispatch of the first interval.
                                            sin_apertura(New String() {rs2("cuenta_mst").Value.ToString, rs2("particion").Value.ToString, rs2("nom_cuenta").Value.ToString, rs2("num_part").Value.ToString, Format(hora_apertura, "HH:mm:ss"), Format(hora_cierre, "HH:mm:ss"), Str(hora_apertura_num), Str(hora_cierre_num), Format(Hora_aper_desdoble, "HH:mm:ss"), Format(Hora_ciere_desdoble, "HH:mm:ss"), feriado, Nothing})
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' The tag "dia 5" identifies Friday's first interval in both
                                    ' logs.
                                    errors_log(ex.Message, "Servicio Control - control - Crt_apr_cie activo 1 - dia 5")
                                    eventlog_control.WriteEntry(rs2("cuenta_mst").Value.ToString & " Servicio Control - control - Crt_apr_cie activo 1 - dia 5 " & ex.Message)
                                End Try
                                ' Saturday's first interval is handled in this Try. today_w is 6,
                                ' which equals DayOfWeek.Saturday.
                                Try
                                    'Sabado
                                    If today_w = DayOfWeek.Saturday Then
                                        ' The opening comes from sab_ap1, with tolerance
                                        ' ret_ing_sab.
                                        Try
                                            If Not IsDBNull(rs2("sab_ap1").Value) Then
                                                If Format(Date.Parse(rs2("sab_ap1").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                    hora_apertura = Format(Date.Parse(rs2("sab_ap1").Value.ToString), "HH:mm:ss")
                                                    If Not IsDBNull(rs2("ret_ing_sab").Value) Then
                                                        If rs2("ret_ing_sab").Value.ToString <> "" Then
                                                            If Format(Date.Parse(rs2("ret_ing_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                                Hora_aper_desdoble = Format(Date.Parse(RestarHoras_sap(rs2("sab_ap1").Value.ToString, rs2("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                                            Else
                                                                Hora_aper_desdoble = hora_apertura
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    hora_apertura = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                                End If
                                            Else
                                                hora_apertura = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        ' The closing comes from sab_ci1 and ret_sal_sab in its
                                        ' own Try.
                                        Try
                                            If Not IsDBNull(rs2("sab_ci1").Value) Then
                                                If Format(Date.Parse(rs2("sab_ci1").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                    hora_cierre = Format(Date.Parse(rs2("sab_ci1").Value.ToString), "HH:mm:ss")
                                                    If Not IsDBNull(rs2("ret_sal_sab").Value) Then
                                                        If rs2("ret_sal_sab").Value.ToString <> "" Then
                                                            If Format(Date.Parse(rs2("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                                Hora_ciere_desdoble = Format(Date.Parse(sumar_horas_horario(rs2("sab_ci1").Value.ToString, rs2("ret_sal_sab").Value.ToString)), "HH:mm:ss")
                                                            Else
                                                                Hora_ciere_desdoble = hora_cierre
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    hora_cierre = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                                End If
                                            Else
                                                hora_cierre = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        ' This is the jump test for Saturday, based on sab_ap2.
                                        Try
                                            If rs2("activo2").Value.ToString = "True" Then
                                                If Not IsDBNull(rs2("sab_ap2").Value) Then
                                                    If Format(Date.Parse(rs2("sab_ap2").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                        If Format(Date.Parse(rs2("sab_ap2").Value.ToString), "HH:mm:ss") < hora Then
                                                            GoTo siguiente2
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                            ' Saturday is the only day whose jump-test failure is
                                            ' logged, under the tag "3era". The other days clear
                                            ' the same failure silently.
                                            errors_log(ex.Message, "Servicio Control - control - Crt_apr_cie activo 1- dia 6 - 3era")
                                        End Try
                                        Try
                                            ' The same positional 12-slot array as in the other
                                            ' days. Its failures are logged with the "dia 6 -
                                            ' Array" tag.
                                            sin_apertura(New String() {rs2("cuenta_mst").Value.ToString, rs2("particion").Value.ToString, rs2("nom_cuenta").Value.ToString, rs2("num_part").Value.ToString, Format(hora_apertura, "HH:mm:ss"), Format(hora_cierre, "HH:mm:ss"), Str(hora_apertura_num), Str(hora_cierre_num), Format(Hora_aper_desdoble, "HH:mm:ss"), Format(Hora_ciere_desdoble, "HH:mm:ss"), feriado, Nothing})
                                        Catch ex As Exception
                                            Err.Clear()
                                            errors_log(ex.Message, "Servicio Control - control - Crt_apr_cie activo 1- dia 6 - Array")
                                        End Try
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' The tag "dia 6" identifies Saturday's first interval.
                                    ' Failures of the array call carry their own "Array" tag
                                    ' instead.
                                    errors_log(ex.Message, "Servicio Control - control - Crt_apr_cie activo 1- dia 6")
                                    eventlog_control.WriteEntry(rs2("cuenta_mst").Value.ToString & " Servicio Control - control - Crt_apr_cie activo 1 - dia 6 " & ex.Message)
                                End Try
                                ' Sunday's first interval is handled in this Try. Here the closing
                                ' read has its own Try, unlike Sunday's second interval further
                                ' down.
                                Try
                                    'Domingo
                                    If today_w = 7 Then
                                        ' The opening comes from dom_ap1, with tolerance
                                        ' ret_ing_dom.
                                        Try
                                            If Not IsDBNull(rs2("dom_ap1").Value) Then
                                                If Format(Date.Parse(rs2("dom_ap1").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                    hora_apertura = Format(Date.Parse(rs2("dom_ap1").Value.ToString), "HH:mm:ss")
                                                    If Not IsDBNull(rs2("ret_ing_dom").Value) Then
                                                        If rs2("ret_ing_dom").Value.ToString <> "" Then
                                                            If Format(Date.Parse(rs2("ret_ing_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                                Hora_aper_desdoble = Format(Date.Parse(RestarHoras_sap(rs2("dom_ap1").Value.ToString, rs2("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                                            Else
                                                                Hora_aper_desdoble = hora_apertura
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    hora_apertura = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                                End If
                                            Else
                                                hora_apertura = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        ' The closing comes from dom_ci1 and ret_sal_dom.
                                        Try
                                            If Not IsDBNull(rs2("dom_ci1").Value) Then
                                                If Format(Date.Parse(rs2("dom_ci1").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                    hora_cierre = Format(Date.Parse(rs2("dom_ci1").Value.ToString), "HH:mm:ss")
                                                    If Not IsDBNull(rs2("ret_sal_dom").Value) Then
                                                        If rs2("ret_sal_dom").Value.ToString <> "" Then
                                                            If Format(Date.Parse(rs2("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                                Hora_ciere_desdoble = Format(Date.Parse(sumar_horas_horario(rs2("dom_ci1").Value.ToString, rs2("ret_sal_dom").Value.ToString)), "HH:mm:ss")
                                                            Else
                                                                Hora_ciere_desdoble = hora_cierre
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    hora_cierre = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                                End If
                                            Else
                                                hora_cierre = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        ' This is the jump test for Sunday, based on dom_ap2.
                                        Try
                                            If rs2("activo2").Value.ToString = "True" Then
                                                If Not IsDBNull(rs2("dom_ap2").Value) Then
                                                    If Format(Date.Parse(rs2("dom_ap2").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                        If Format(Date.Parse(rs2("dom_ap2").Value.ToString), "HH:mm:ss") < hora Then
                                                            GoTo siguiente2
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        Try
                                            ' This is the Sunday dispatch of the first interval.
                                            ' It is skipped only by the jump or by a failure in
                                            ' the enclosing Try.
                                            sin_apertura(New String() {rs2("cuenta_mst").Value.ToString, rs2("particion").Value.ToString, rs2("nom_cuenta").Value.ToString, rs2("num_part").Value.ToString, Format(hora_apertura, "HH:mm:ss"), Format(hora_cierre, "HH:mm:ss"), Str(hora_apertura_num), Str(hora_cierre_num), Format(Hora_aper_desdoble, "HH:mm:ss"), Format(Hora_ciere_desdoble, "HH:mm:ss"), feriado, Nothing})
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' The tag "dia 7" identifies Sunday's first interval.
                                    errors_log(ex.Message, "Servicio Control - control - Crt_apr_cie activo 1- dia 7")
                                    eventlog_control.WriteEntry(rs2("cuenta_mst").Value.ToString & " Servicio Control - control - Crt_apr_cie activo 1 - dia 7 " & ex.Message)
                                End Try
                            End If
                        End If
' Jump target for the second-interval check above. It is also reached normally after the
' first-interval blocks, so both intervals can be dispatched on the same pass.
siguiente2:
                        'aper cierre segundo intervalo
                        'Lunes
                        If Not IsDBNull(rs2("activo2").Value) Then
                            ' Second interval: it runs whenever activo2 is exactly "True", whether
                            ' or not activo1 is set. It has no time-based skip, so it is
                            ' dispatched on every pass for today's weekday.
                            If rs2("activo2").Value.ToString = "True" Then
                                ' This is Monday's second interval. It is reached both by falling
                                ' through after the first interval and by the GoTo, so the shared
                                ' time variables may already hold first-interval values for this
                                ' row.
                                Try
                                    If today_w = DayOfWeek.Monday Then
                                        ' The opening of Monday's second interval comes from
                                        ' lun_ap2.
                                        Try
                                            ' A NULL or midnight lun_ap2 sets hora_apertura to the
                                            ' marker, overwriting the first interval's opening.
                                            If Not IsDBNull(rs2("lun_ap2").Value) Then
                                                If Format(Date.Parse(rs2("lun_ap2").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                    hora_apertura = Format(Date.Parse(rs2("lun_ap2").Value.ToString), "HH:mm:ss")
                                                    ' Both intervals of a day share the same tolerance
                                                    ' fields (ret_ing_* and ret_sal_*). Changing a
                                                    ' tolerance changes the derived opening and closing
                                                    ' of both intervals.
                                                    If Not IsDBNull(rs2("ret_ing_lun").Value) Then
                                                        If rs2("ret_ing_lun").Value.ToString <> "" Then
                                                            If Format(Date.Parse(rs2("ret_ing_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                                ' When ret_ing_lun is NULL or empty, nothing here
                                                                ' runs. Hora_aper_desdoble then still holds the
                                                                ' value computed for this row's first interval, or
                                                                ' the row-start default if none was computed.
                                                                Hora_aper_desdoble = Format(Date.Parse(RestarHoras_sap(rs2("lun_ap2").Value.ToString, rs2("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                                            Else
                                                                Hora_aper_desdoble = hora_apertura
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    hora_apertura = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                                End If
                                            Else
                                                hora_apertura = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        ' The closing of Monday's second interval comes from
                                        ' lun_ci2, in its own Try.
                                        Try
                                            If Not IsDBNull(rs2("lun_ci2").Value) Then
                                                If Format(Date.Parse(rs2("lun_ci2").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                    hora_cierre = Format(Date.Parse(rs2("lun_ci2").Value.ToString), "HH:mm:ss")
                                                    If Not IsDBNull(rs2("ret_sal_lun").Value) Then
                                                        If rs2("ret_sal_lun").Value.ToString <> "" Then
                                                            If Format(Date.Parse(rs2("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                                ' The closing carries over the same way: without a
                                                                ' ret_sal_lun value, Hora_ciere_desdoble keeps
                                                                ' whatever the first interval set.
                                                                Hora_ciere_desdoble = Format(Date.Parse(sumar_horas_horario(rs2("lun_ci2").Value.ToString, rs2("ret_sal_lun").Value.ToString)), "HH:mm:ss")
                                                            Else
                                                                Hora_ciere_desdoble = hora_cierre
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    hora_cierre = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                                End If
                                            Else
                                                hora_cierre = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        Try
                                            ' Same positional array as the first interval.
                                            ' sin_apertura receives no flag saying which interval
                                            ' these times belong to.
                                            sin_apertura(New String() {rs2("cuenta_mst").Value.ToString, rs2("particion").Value.ToString, rs2("nom_cuenta").Value.ToString, rs2("num_part").Value.ToString, Format(hora_apertura, "HH:mm:ss"), Format(hora_cierre, "HH:mm:ss"), Str(hora_apertura_num), Str(hora_cierre_num), Format(Hora_aper_desdoble, "HH:mm:ss"), Format(Hora_ciere_desdoble, "HH:mm:ss"), feriado, Nothing})
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try

                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' The "activo 2" tags separate second-interval failures from
                                    ' first-interval ones in both logs.
                                    errors_log(ex.Message, "Servicio Control - control - Crt_apr_cie activo 2- dia 1")
                                    eventlog_control.WriteEntry(rs2("cuenta_mst").Value.ToString & " Servicio Control - control - Crt_apr_cie activo 2 - dia 1 " & ex.Message)
                                End Try
                                ' Tuesday's second interval is handled in this Try, using mar_ap2
                                ' and mar_ci2 with the shared Tuesday tolerance columns.
                                Try
                                    'Martes
                                    If today_w = DayOfWeek.Tuesday Then
                                        ' The opening of Tuesday's second interval is built in its
                                        ' own Try.
                                        Try
                                            If Not IsDBNull(rs2("mar_ap2").Value) Then
                                                If Format(Date.Parse(rs2("mar_ap2").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                    hora_apertura = Format(Date.Parse(rs2("mar_ap2").Value.ToString), "HH:mm:ss")
                                                    If Not IsDBNull(rs2("ret_ing_mar").Value) Then
                                                        If rs2("ret_ing_mar").Value.ToString <> "" Then
                                                            If Format(Date.Parse(rs2("ret_ing_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                                Hora_aper_desdoble = Format(Date.Parse(RestarHoras_sap(rs2("mar_ap2").Value.ToString, rs2("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                                            Else
                                                                Hora_aper_desdoble = hora_apertura
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    hora_apertura = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                                End If
                                            Else
                                                hora_apertura = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        ' The closing of Tuesday's second interval is built from
                                        ' mar_ci2 and ret_sal_mar.
                                        Try
                                            If Not IsDBNull(rs2("mar_ci2").Value) Then
                                                If Format(Date.Parse(rs2("mar_ci2").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                    hora_cierre = Format(Date.Parse(rs2("mar_ci2").Value.ToString), "HH:mm:ss")
                                                    If Not IsDBNull(rs2("ret_sal_mar").Value) Then
                                                        If rs2("ret_sal_mar").Value.ToString <> "" Then
                                                            If Format(Date.Parse(rs2("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                                Hora_ciere_desdoble = Format(Date.Parse(sumar_horas_horario(rs2("mar_ci2").Value.ToString, rs2("ret_sal_mar").Value.ToString)), "HH:mm:ss")
                                                            Else
                                                                Hora_ciere_desdoble = hora_cierre
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    hora_cierre = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                                End If
                                            Else
                                                hora_cierre = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        Try
                                            ' This is the Tuesday dispatch of the second interval.
                                            sin_apertura(New String() {rs2("cuenta_mst").Value.ToString, rs2("particion").Value.ToString, rs2("nom_cuenta").Value.ToString, rs2("num_part").Value.ToString, Format(hora_apertura, "HH:mm:ss"), Format(hora_cierre, "HH:mm:ss"), Str(hora_apertura_num), Str(hora_cierre_num), Format(Hora_aper_desdoble, "HH:mm:ss"), Format(Hora_ciere_desdoble, "HH:mm:ss"), feriado, Nothing})
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' The tag "activo 2- dia 2" identifies Tuesday's second
                                    ' interval.
                                    errors_log(ex.Message, "Servicio Control - control - Crt_apr_cie activo 2- dia 2")
                                    eventlog_control.WriteEntry(rs2("cuenta_mst").Value.ToString & " Servicio Control - control - Crt_apr_cie activo 2 - dia 2 " & ex.Message)
                                End Try
                                ' Wednesday's second interval differs from Wednesday's first: this
                                ' block sets the midnight marker explicitly in its Else branches.
                                Try
                                    'Miercoles
                                    If today_w = DayOfWeek.Wednesday Then
                                        ' The opening comes from mie_ap2, with tolerance
                                        ' ret_ing_mie.
                                        Try
                                            If Not IsDBNull(rs2("mie_ap2").Value) Then
                                                If Format(Date.Parse(rs2("mie_ap2").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                    hora_apertura = Format(Date.Parse(rs2("mie_ap2").Value.ToString), "HH:mm:ss")
                                                    If Not IsDBNull(rs2("ret_ing_mie").Value) Then
                                                        If rs2("ret_ing_mie").Value.ToString <> "" Then
                                                            If Format(Date.Parse(rs2("ret_ing_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                                Hora_aper_desdoble = Format(Date.Parse(RestarHoras_sap(rs2("mie_ap2").Value.ToString, rs2("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                                            Else
                                                                Hora_aper_desdoble = hora_apertura
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    hora_apertura = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                                End If
                                            Else
                                                hora_apertura = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        ' The closing comes from mie_ci2 and ret_sal_mie.
                                        Try
                                            If Not IsDBNull(rs2("mie_ci2").Value) Then
                                                If Format(Date.Parse(rs2("mie_ci2").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                    hora_cierre = Format(Date.Parse(rs2("mie_ci2").Value.ToString), "HH:mm:ss")
                                                    If Not IsDBNull(rs2("ret_sal_mie").Value) Then
                                                        If rs2("ret_sal_mie").Value.ToString <> "" Then
                                                            If Format(Date.Parse(rs2("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                                Hora_ciere_desdoble = Format(Date.Parse(sumar_horas_horario(rs2("mie_ci2").Value.ToString, rs2("ret_sal_mie").Value.ToString)), "HH:mm:ss")
                                                            Else
                                                                Hora_ciere_desdoble = hora_cierre
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    hora_cierre = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                                End If
                                            Else
                                                hora_cierre = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        Try
                                            ' This is the Wednesday dispatch of the second
                                            ' interval.
                                            sin_apertura(New String() {rs2("cuenta_mst").Value.ToString, rs2("particion").Value.ToString, rs2("nom_cuenta").Value.ToString, rs2("num_part").Value.ToString, Format(hora_apertura, "HH:mm:ss"), Format(hora_cierre, "HH:mm:ss"), Str(hora_apertura_num), Str(hora_cierre_num), Format(Hora_aper_desdoble, "HH:mm:ss"), Format(Hora_ciere_desdoble, "HH:mm:ss"), feriado, Nothing})
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Control - control - Crt_apr_cie activo 2- dia 3")
                                    eventlog_control.WriteEntry(rs2("cuenta_mst").Value.ToString & " Servicio Control - control - Crt_apr_cie activo 2 - dia 3 " & ex.Message)
                                End Try
                                ' Thursday's second interval parses the helper results and formats
                                ' them as HH:mm:ss, unlike Thursday's first interval, which
                                ' assigns them directly.
                                Try
                                    'Jueves
                                    If today_w = DayOfWeek.Thursday Then
                                        ' The opening comes from jue_ap2, with tolerance
                                        ' ret_ing_jue.
                                        Try
                                            If Not IsDBNull(rs2("jue_ap2").Value) Then
                                                If Format(Date.Parse(rs2("jue_ap2").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                    hora_apertura = Format(Date.Parse(rs2("jue_ap2").Value.ToString), "HH:mm:ss")
                                                    If Not IsDBNull(rs2("ret_ing_jue").Value) Then
                                                        If rs2("ret_ing_jue").Value.ToString <> "" Then
                                                            If Format(Date.Parse(rs2("ret_ing_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                                Hora_aper_desdoble = Format(Date.Parse(RestarHoras_sap(rs2("jue_ap2").Value.ToString, rs2("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                                            Else
                                                                Hora_aper_desdoble = hora_apertura
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    hora_apertura = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                                End If
                                            Else
                                                hora_apertura = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        ' The closing comes from jue_ci2 and ret_sal_jue.
                                        Try
                                            If Not IsDBNull(rs2("jue_ci2").Value) Then
                                                If Format(Date.Parse(rs2("jue_ci2").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                    hora_cierre = Format(Date.Parse(rs2("jue_ci2").Value.ToString), "HH:mm:ss")
                                                    If Not IsDBNull(rs2("ret_sal_jue").Value) Then
                                                        If rs2("ret_sal_jue").Value.ToString <> "" Then
                                                            If Format(Date.Parse(rs2("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                                Hora_ciere_desdoble = Format(Date.Parse(sumar_horas_horario(rs2("jue_ci2").Value.ToString, rs2("ret_sal_jue").Value.ToString)), "HH:mm:ss")
                                                            Else
                                                                Hora_ciere_desdoble = hora_cierre
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    hora_cierre = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                                End If
                                            Else
                                                hora_cierre = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        Try
                                            ' This is the Thursday dispatch of the second
                                            ' interval.
                                            sin_apertura(New String() {rs2("cuenta_mst").Value.ToString, rs2("particion").Value.ToString, rs2("nom_cuenta").Value.ToString, rs2("num_part").Value.ToString, Format(hora_apertura, "HH:mm:ss"), Format(hora_cierre, "HH:mm:ss"), Str(hora_apertura_num), Str(hora_cierre_num), Format(Hora_aper_desdoble, "HH:mm:ss"), Format(Hora_ciere_desdoble, "HH:mm:ss"), feriado, Nothing})
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Control - control - Crt_apr_cie activo 2- dia 4")
                                    eventlog_control.WriteEntry(rs2("cuenta_mst").Value.ToString & " Servicio Control - control - Crt_apr_cie activo 2 - dia 4 " & ex.Message)
                                End Try
                                ' Friday's second interval is handled in this Try, using vie_ap2
                                ' and vie_ci2.
                                Try
                                    'Viernes
                                    If today_w = DayOfWeek.Friday Then
                                        ' The opening is built from vie_ap2 and ret_ing_vie.
                                        Try
                                            If Not IsDBNull(rs2("vie_ap2").Value) Then
                                                If Format(Date.Parse(rs2("vie_ap2").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                    hora_apertura = Format(Date.Parse(rs2("vie_ap2").Value.ToString), "HH:mm:ss")
                                                    If Not IsDBNull(rs2("ret_ing_vie").Value) Then
                                                        If rs2("ret_ing_vie").Value.ToString <> "" Then
                                                            If Format(Date.Parse(rs2("ret_ing_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                                Hora_aper_desdoble = Format(Date.Parse(RestarHoras_sap(rs2("vie_ap2").Value.ToString, rs2("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                                            Else
                                                                Hora_aper_desdoble = hora_apertura
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    hora_apertura = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                                End If
                                            Else
                                                hora_apertura = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        ' The closing is built from vie_ci2 and ret_sal_vie.
                                        Try
                                            If Not IsDBNull(rs2("vie_ci2").Value) Then
                                                If Format(Date.Parse(rs2("vie_ci2").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                    hora_cierre = Format(Date.Parse(rs2("vie_ci2").Value.ToString), "HH:mm:ss")
                                                    If Not IsDBNull(rs2("ret_sal_vie").Value) Then
                                                        If rs2("ret_sal_vie").Value.ToString <> "" Then
                                                            If Format(Date.Parse(rs2("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                                Hora_ciere_desdoble = Format(Date.Parse(sumar_horas_horario(rs2("vie_ci2").Value.ToString, rs2("ret_sal_vie").Value.ToString)), "HH:mm:ss")
                                                            Else
                                                                Hora_ciere_desdoble = hora_cierre
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    hora_cierre = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                                End If
                                            Else
                                                hora_cierre = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        Try
                                            ' This is the Friday dispatch of the second interval.
                                            sin_apertura(New String() {rs2("cuenta_mst").Value.ToString, rs2("particion").Value.ToString, rs2("nom_cuenta").Value.ToString, rs2("num_part").Value.ToString, Format(hora_apertura, "HH:mm:ss"), Format(hora_cierre, "HH:mm:ss"), Str(hora_apertura_num), Str(hora_cierre_num), Format(Hora_aper_desdoble, "HH:mm:ss"), Format(Hora_ciere_desdoble, "HH:mm:ss"), feriado, Nothing})
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Control - control - Crt_apr_cie activo 2- dia 5")
                                    eventlog_control.WriteEntry(rs2("cuenta_mst").Value.ToString & " Servicio Control - control - Crt_apr_cie activo 2 - dia 5 " & ex.Message)
                                End Try
                                ' Saturday's second interval is handled in this Try. Unlike
                                ' Saturday's first interval, its inner handlers clear failures
                                ' without logging.
                                Try
                                    'Sabado
                                    If today_w = DayOfWeek.Saturday Then
                                        ' The opening comes from sab_ap2, with tolerance
                                        ' ret_ing_sab.
                                        Try
                                            If Not IsDBNull(rs2("sab_ap2").Value) Then
                                                If Format(Date.Parse(rs2("sab_ap2").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                    hora_apertura = Format(Date.Parse(rs2("sab_ap2").Value.ToString), "HH:mm:ss")
                                                    If Not IsDBNull(rs2("ret_ing_sab").Value) Then
                                                        If rs2("ret_ing_sab").Value.ToString <> "" Then
                                                            If Format(Date.Parse(rs2("ret_ing_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                                Hora_aper_desdoble = Format(Date.Parse(RestarHoras_sap(rs2("sab_ap2").Value.ToString, rs2("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                                            Else
                                                                Hora_aper_desdoble = hora_apertura
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    hora_apertura = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                                End If
                                            Else
                                                hora_apertura = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        ' The closing comes from sab_ci2 and ret_sal_sab.
                                        Try
                                            If Not IsDBNull(rs2("sab_ci2").Value) Then
                                                If Format(Date.Parse(rs2("sab_ci2").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                    hora_cierre = Format(Date.Parse(rs2("sab_ci2").Value.ToString), "HH:mm:ss")
                                                    If Not IsDBNull(rs2("ret_sal_sab").Value) Then
                                                        If rs2("ret_sal_sab").Value.ToString <> "" Then
                                                            If Format(Date.Parse(rs2("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                                Hora_ciere_desdoble = Format(Date.Parse(sumar_horas_horario(rs2("sab_ci2").Value.ToString, rs2("ret_sal_sab").Value.ToString)), "HH:mm:ss")
                                                            Else
                                                                Hora_ciere_desdoble = hora_cierre
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    hora_cierre = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                                End If
                                            Else
                                                hora_cierre = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        Try
                                            ' This is the Saturday dispatch of the second
                                            ' interval.
                                            sin_apertura(New String() {rs2("cuenta_mst").Value.ToString, rs2("particion").Value.ToString, rs2("nom_cuenta").Value.ToString, rs2("num_part").Value.ToString, Format(hora_apertura, "HH:mm:ss"), Format(hora_cierre, "HH:mm:ss"), Str(hora_apertura_num), Str(hora_cierre_num), Format(Hora_aper_desdoble, "HH:mm:ss"), Format(Hora_ciere_desdoble, "HH:mm:ss"), feriado, Nothing})
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Control - control - Crt_apr_cie activo 2- dia 6")
                                    eventlog_control.WriteEntry(rs2("cuenta_mst").Value.ToString & " Servicio Control - control - Crt_apr_cie activo 2 - dia 6 " & ex.Message)
                                End Try
                                ' Sunday's second interval is handled in this Try. today_w is
                                ' compared with the literal 7, as in the first interval.
                                Try
                                    'Domingo
                                    If today_w = 7 Then
                                        ' The opening comes from dom_ap2, with tolerance
                                        ' ret_ing_dom.
                                        Try
                                            If Not IsDBNull(rs2("dom_ap2").Value) Then
                                                If Format(Date.Parse(rs2("dom_ap2").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                    hora_apertura = Format(Date.Parse(rs2("dom_ap2").Value.ToString), "HH:mm:ss")
                                                    If Not IsDBNull(rs2("ret_ing_dom").Value) Then
                                                        If rs2("ret_ing_dom").Value.ToString <> "" Then
                                                            If Format(Date.Parse(rs2("ret_ing_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                                Hora_aper_desdoble = Format(Date.Parse(RestarHoras_sap(rs2("dom_ap2").Value.ToString, rs2("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                                            Else
                                                                Hora_aper_desdoble = hora_apertura
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    hora_apertura = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                                End If
                                            Else
                                                hora_apertura = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        ' As with Monday's first interval, this closing read has
                                        ' no Try of its own. A parse failure lands in the Sunday
                                        ' handler and skips the Sunday second-interval dispatch.
                                        If Not IsDBNull(rs2("dom_ci2").Value) Then
                                            ' A midnight dom_ci2 stores the marker. An unparsable
                                            ' one goes straight to the Sunday handler.
                                            If Format(Date.Parse(rs2("dom_ci2").Value.ToString), "HH:mm:ss") <> tiempo Then
                                                hora_cierre = Format(Date.Parse(rs2("dom_ci2").Value.ToString), "HH:mm:ss")
                                                If Not IsDBNull(rs2("ret_sal_dom").Value) Then
                                                    If rs2("ret_sal_dom").Value.ToString <> "" Then
                                                        If Format(Date.Parse(rs2("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                            Hora_ciere_desdoble = Format(Date.Parse(sumar_horas_horario(rs2("dom_ci2").Value.ToString, rs2("ret_sal_dom").Value.ToString)), "HH:mm:ss")
                                                        Else
                                                            Hora_ciere_desdoble = hora_cierre
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                hora_cierre = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                            End If
                                        Else
                                            hora_cierre = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                        End If
                                        Try
                                            ' This is the Sunday dispatch of the second interval.
                                            ' It runs only if the unguarded closing read above did
                                            ' not throw.
                                            sin_apertura(New String() {rs2("cuenta_mst").Value.ToString, rs2("particion").Value.ToString, rs2("nom_cuenta").Value.ToString, rs2("num_part").Value.ToString, Format(hora_apertura, "HH:mm:ss"), Format(hora_cierre, "HH:mm:ss"), Str(hora_apertura_num), Str(hora_cierre_num), Format(Hora_aper_desdoble, "HH:mm:ss"), Format(Hora_ciere_desdoble, "HH:mm:ss"), feriado, Nothing})
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' The tag "activo 2- dia 7" identifies Sunday's second
                                    ' interval.
                                    errors_log(ex.Message, "Servicio Control - control - Crt_apr_cie activo 2- dia 7")
                                    eventlog_control.WriteEntry(rs2("cuenta_mst").Value.ToString & " Servicio Control - control - Crt_apr_cie activo 2 - dia 7 " & ex.Message)
                                End Try
                            End If
                        End If
                    Catch ex As Exception
                        ' The row-level handler swallows any remaining exception, so one bad
                        ' schedule row never stops the remaining accounts from being checked.
                        Err.Clear()
                    End Try
                    ' A 10 ms pause per row throttles the scan. With 500 accounts, one pass takes
                    ' at least 5 s plus the 1 s pause below.
                    Threading.Thread.Sleep(10)
                    ' MoveNext comes after the pause and outside the row-level Try. If advancing
                    ' throws, the outer Catch ends the polling loop.
                    rs2.MoveNext()
                End While
                ' Reached only after every row, so the status table is marked only after a
                ' complete pass.
                rs2.Close()
                ' Clearing rs2 right after Close means that, if a later step of this pass ends the
                ' loop, the outer Catch finds Nothing and does not try to close the recordset
                ' again.
                rs2 = Nothing
                ' One second between the end of the scan and the status update. Together with the
                ' per-row pauses, this sets the minimum length of a polling cycle.
                Threading.Thread.Sleep(1000)
                ' The recordset is created outside the Try that follows. A failure while creating
                ' it ends the polling loop through the outer Catch.
                Dim rs As New ADODB.Recordset
                ' This Try guards only the status query and the write. Neither one affects the
                ' schedule scan of the next pass.
                Try
                    ' The status column is set to 'True' after every completed pass. A row is
                    ' inserted only when the table is empty.
                    rs.Open("select crt_aper_cie from control_servicios", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    ' EOF being False right after Open means control_servicios already has at
                    ' least one row.
                    If rs.EOF = False Then
                        ' The update has no WHERE clause, so every row in control_servicios gets
                        ' the flag.
                        dbs.Execute("update control_servicios set crt_aper_cie ='True'")
                    Else
                        ' The insert names only the crt_aper_cie column, so any other columns of
                        ' the new row are left to the database.
                        dbs.Execute("insert into control_servicios(crt_aper_cie) value ('True')")
                    End If
                    ' rs stays open while the Execute calls run. It is used only to test whether
                    ' the table is empty.
                    If rs.State > 0 Then rs.Close()
                    rs = Nothing
                Catch ex As Exception
                    ' A failure here is swallowed without logging, and polling carries on with the
                    ' next pass.
                    Err.Clear()
                    ' If Open failed, rs still refers to the object but its State is 0. Only the
                    ' reference is cleared.
                    If rs Is Nothing = False Then
                        If rs.State > 0 Then rs.Close()
                        rs = Nothing
                    End If
                End Try
            End While
        Catch ex As Exception

            ' Reached only when the polling loop has ended. Each cleanup step has its own Try so
            ' that a failure while closing cannot stop the error from being logged.
            Try
                ' rs2 is not Nothing here only when the exception escaped during a schedule scan,
                ' before the reference was cleared after Close. If Open itself failed, State is 0
                ' and only the reference is cleared.
                If rs2 Is Nothing = False Then
                    If rs2.State > 0 Then rs2.Close()
                    rs2 = Nothing
                End If
            Catch ex2 As Exception
                ' A failure while closing is cleared so that the log call below still runs.
                Err.Clear()
            End Try
            Try
                ' errors_log is wrapped as well, so a logging failure cannot escape this Sub.
                errors_log(ex.Message, "Servicio Control - control - ctr_aper_cie 2")
            Catch ex2 As Exception
                ' A failing errors_log call is cleared here. The polling loop's error then goes
                ' unrecorded, but the Sub still returns normally.
                Err.Clear()
            End Try
            ' After this final Err.Clear the Sub returns. Nothing here restarts the loop, so
            ' schedule checks stop until crt_aper_cie is called again.
            Err.Clear()

        End Try
    End Sub
End Module
