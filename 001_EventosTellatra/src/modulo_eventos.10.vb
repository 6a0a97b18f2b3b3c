' Decides whether the current time of day is past the closing time stored for one account and
' partition in the horario table. One parameterized ADODB query reads the row. From the weekday,
' the code picks that day's ci, ap and ret_sal columns and builds a lower bound, ent, and an
' optional upper bound, sal. Both bounds are compared with the current time of day. Schedule 1
' runs before schedule 2, and the local ent and sal values carry from one to the other. Errors go
' to errors_log and become a False result, and each return path closes the recordset first.
Imports ADODB
Imports System.Data.Odbc
Partial Public Class modulo_eventos
#Region "Module2.2"

    ''' <summary>
    ''' Returns True when the current local time of day is past today's closing time in schedule 1
    ''' or schedule 2 of the horario row for this account and partition. Schedule 1 is checked first
    ''' and can only end the method with True. Schedule 2 can end it with True or False. No row,
    ''' inactive schedules and failures all give False. Exceptions are logged and never thrown to
    ''' the caller.
    ''' </summary>
    Private Function pasada_cierre(ByVal cuenta_m2 As String, ByVal num_part_m2 As String) As Boolean
        ' Neither ent nor sal is reset between schedule 1 and schedule 2. A value that is not
        ' overwritten keeps its last assignment, or Date's default of midnight if it was never
        ' assigned.
        Dim sal As Date
        ' ent ends up as the closing time from today's ci column, or as the SumarHoras result when
        ' a tolerance is set. The current time must not be earlier than ent for a True. Within
        ' schedule 1, only today's block assigns ent, so it always enters schedule 1 at midnight.
        Dim ent As Date
        ' Despite its name, horario_cierre holds the current time of day, not a closing time. Both
        ' ent and sal are compared against it in every day block.
        Dim horario_cierre As Date

        ' The recordset is created before the Try, so the outer Catch can still test its State and
        ' close it even when the failure happens before the query runs.
        Dim rs1 As New ADODB.Recordset
        ' False is the result on every path that does not reach an explicit True.
        pasada_cierre = False

        ' This outer Try guards the query and the activo checks. Each day block has its own inner
        ' Try, so a failure inside one day is logged there and execution continues, rather than
        ' reaching the handler at the end of this method.
        Try

            ' Monday counts as 1 and Sunday as 7, matching the order of the day blocks below.
            ' Exactly one block in each section can match.
            Dim inia As Integer = Weekday(Now, FirstDayOfWeek.Monday)

            Dim hora_evento As Date
            ' Converting to UTC and back yields local wall-clock time. Stored schedule times are
            ' compared against it directly, with no time-zone adjustment.
            hora_evento = Now.ToUniversalTime()
            hora_evento = hora_evento.ToLocalTime()

            ' Format gives a string such as "14:05:30". Assigning it to a Date converts it with
            ' the current culture and leaves the date part at the default. horario_cierre, ent,
            ' sal and franja_o therefore share the same base date, and only the time of day takes
            ' part in the comparisons.
            horario_cierre = Format(CType(hora_evento, Date), "HH:mm:ss")

            rs1 = New ADODB.Recordset ' se declara de nuevo el recorset ya que este se nulifica cada ves que se realiza una accion sobre este
            ' A new Command with its own parameter list is built on every call, so no parameter
            ' value from an earlier account or partition can leak into this query.
            Dim cmd As New ADODB.Command
            ' The command runs on dbs. This method closes only the recordset it opened and never
            ' closes that connection.
            cmd.ActiveConnection = dbs
            ' Every column read later must come back from this select: activo1, activo2 and each
            ' day's ci, ap and ret_sal columns. A missing day column throws inside that day's Try
            ' and is logged there. A missing activo1 or activo2 column ends in the outer Catch.
            cmd.CommandText = "select * from horario where cuenta_mst = ? and num_part = ?"
            ' Parameters bind by position to the two ? markers, so the Append order must follow
            ' the query. Len of Nothing is 0, and a zero size is not accepted for an adVarChar
            ' parameter, hence the minimum of 1. If(…, "") sends an empty string in place of
            ' Nothing.
            cmd.Parameters.Append(cmd.CreateParameter("cuenta_mst", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(Len(cuenta_m2), 1), If(cuenta_m2, "")))
            ' Worked sizes: with cuenta_m2 "A12" and num_part_m2 "3", the declared sizes are 3 and
            ' 1. With either argument Nothing, the size is 1 and the value sent is empty text.
            cmd.Parameters.Append(cmd.CreateParameter("num_part", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(Len(num_part_m2), 1), If(num_part_m2, "")))
            ' Only the current row is read and there is no MoveNext. If several rows share the
            ' account and partition, the first one returned decides. With no row, EOF is true and
            ' the method returns False.
            rs1.Open(cmd, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            ' Every later Fields call reads this same current row, because rs1 is never moved. The
            ' schedule 1 and schedule 2 sections therefore see identical data.
            If rs1.EOF = False Then
                ' A DBNull activo1 skips all seven schedule 1 blocks, and control goes straight to
                ' the activo2 test after them.
                If IsDBNull(rs1.Fields("activo1").Value) = False Then
                    ' Only a value whose text is exactly "True" turns schedule 1 on. A Boolean
                    ' True converts to that text; a numeric 1 or any other text leaves the
                    ' schedule off.
                    If rs1.Fields("activo1").Value.ToString = "True" Then

                        'lunes
                        Try
                            If inia = 1 Then

                                ' AndAlso keeps Date.Parse from running when lun_ci1 is DBNull.
                                ' The same holds for every ci and ap test below. A DBNull or a
                                ' stored value of "00:00:00" counts as not set, so ent keeps
                                ' whatever it already held.
                                If IsDBNull(rs1.Fields("lun_ci1").Value) = False AndAlso Format(Date.Parse(rs1.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Date.Parse reads the column text with the current culture,
                                    ' and Format keeps only hours, minutes and seconds. Any date
                                    ' stored along with the time is dropped before the value
                                    ' reaches ent, so only the time of day is compared.
                                    ent = Format(Date.Parse(rs1.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                    ' The tolerance is applied only when ret_sal_lun is present,
                                    ' not empty and not midnight. Otherwise ent stays at the bare
                                    ' closing time. The empty-string test is safe on DBNull
                                    ' because its text is empty.
                                    If IsDBNull(rs1.Fields("ret_sal_lun").Value) = False And rs1.Fields("ret_sal_lun").Value.ToString <> "" Then
                                        If Format(Date.Parse(rs1.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' ent becomes the SumarHoras result for lun_ci1 and
                                            ' ret_sal_lun, re-parsed and cut to time of day. A
                                            ' result Date.Parse cannot read throws and is caught
                                            ' below.
                                            ent = Format(Date.Parse(SumarHoras(rs1.Fields("lun_ci1").Value.ToString, rs1.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                ' sal is set only from a non-midnight lun_ap1. Otherwise it keeps
                                ' its earlier value, which before any assignment is the default
                                ' midnight; sal > ent is then false and only the ent test decides.
                                If IsDBNull(rs1.Fields("lun_ap1").Value) = False AndAlso Format(Date.Parse(rs1.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' sal keeps only the time of day. An ap1 value earlier than
                                    ' ent, for example 06:00 with ent 22:00, is not read as the
                                    ' next morning: sal > ent is false and only the ent test below
                                    ' applies. The result is then False from midnight to 22:00 and
                                    ' True from 22:00 to midnight.
                                    sal = Format(Date.Parse(rs1.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                ' Example with sal after ent: ent 18:00, sal 22:00. At 19:00
                                ' neither test below fires and the final check returns True. At
                                ' 23:00 sal is earlier than now, so False. At 17:00 ent is later
                                ' than now, so False. So when sal is after ent, the result is True
                                ' only between ent and sal.
                                If (sal > ent) Then
                                    Dim franja_o As Date
                                    ' franja_o is the last second of the day. The two tests below
                                    ' still apply during that second.
                                    franja_o = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    ' Worked boundary with ent 18:00 and sal 22:00: a current time
                                    ' of exactly 22:00:00 fails sal < horario_cierre, so this
                                    ' branch does not fire and the upper bound counts as inside
                                    ' the window. At 22:00:01 this branch sets False.
                                    If horario_cierre <= franja_o And sal < horario_cierre Then
                                        pasada_cierre = False
                                        ' Exit Try only leaves this day's Try block. Execution
                                        ' goes on through the other day blocks, whose inia test
                                        ' fails, and then into the activo2 section. A False from
                                        ' schedule 1 is therefore never final; only a True ends
                                        ' the method here, and only with schedule 2 inactive.
                                        Exit Try

                                    End If

                                    ' With the same ent of 18:00, a current time of 17:59:59 lands
                                    ' here and sets False. At exactly 18:00:00, ent is not later
                                    ' than now, so the lower bound is inclusive as well.
                                    If horario_cierre <= franja_o And ent > horario_cierre Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                ' When sal is not after ent, only this test applies. That includes
                                ' sal left at its default midnight. With ent 20:00, the result is
                                ' True from 20:00 to the end of the day and False from midnight
                                ' until 20:00.
                                If ent > horario_cierre Then
                                    pasada_cierre = False
                                    Exit Try
                                End If

                                ' A True from schedule 1 ends the method at once when schedule 2 is
                                ' not active; with schedule 2 active, schedule 2 gives the answer.
                                If Not IsDBNull(rs1.Fields("activo2").Value) AndAlso rs1.Fields("activo2").Value.ToString = "True" Then Exit Try
                                ' The recordset is closed here because Exit Function skips the
                                ' close at the end of the method.
                                If Not rs1 Is Nothing Then
                                    ' Close on a recordset that is not open raises an ADO error,
                                    ' so Close is called only when State is above zero. The
                                    ' reference is then dropped so the later checks see Nothing.
                                    If rs1.State > 0 Then rs1.Close()
                                    rs1 = Nothing
                                End If

                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            ' Err.Clear resets the VB Err object. After logging, execution
                            ' continues with the next day block and then schedule 2, so the caller
                            ' only sees the outcome of whatever runs next.
                            Err.Clear()
                            ' The log text carries the account and partition so the failing row
                            ' can be found. The day number in the text matches the inia value that
                            ' selected this block.
                            errors_log(ex.Message(), "Servicio Eventos - Module2.2 - Pasada Cierre - Activo 1 -  Dia 1 -  Cuenta - " + cuenta_m2 + " num_part - " + num_part_m2 + "")
                        End Try

                        'martes
                        Try
                            ' Tuesday: same rules as Monday, with mar_ci1, mar_ap1 and
                            ' ret_sal_mar.
                            If inia = 2 Then

                                ' If mar_ci1 and mar_ap1 are both DBNull or midnight, ent and sal
                                ' stay at midnight. Then sal > ent is false, and ent >
                                ' horario_cierre can never hold, because no time of day is earlier
                                ' than midnight. A Tuesday with schedule 1 active but no times
                                ' therefore gives True at every hour when schedule 2 is off.
                                If IsDBNull(rs1.Fields("mar_ci1").Value) = False AndAlso Format(Date.Parse(rs1.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    Dim e_s As String
                                    ent = Format(Date.Parse(rs1.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs1.Fields("ret_sal_mar").Value) = False And rs1.Fields("ret_sal_mar").Value.ToString <> "" Then
                                        e_s = Format(Date.Parse(rs1.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss")
                                        If Format(Date.Parse(rs1.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' SumarHoras receives the raw mar_ci1 and ret_sal_mar
                                            ' text. If its result is text Date.Parse cannot read,
                                            ' the Tuesday Catch logs the error and ent keeps the
                                            ' bare mar_ci1 time. The mar_ap1 line is then skipped,
                                            ' so sal stays at midnight when schedule 2 starts.
                                            ent = Format(Date.Parse(SumarHoras(rs1.Fields("mar_ci1").Value.ToString, rs1.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss")
                                        End If

                                    End If
                                End If

                                If IsDBNull(rs1.Fields("mar_ap1").Value) = False AndAlso Format(Date.Parse(rs1.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    sal = Format(Date.Parse(rs1.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                ' Example with no closing time: mar_ci1 DBNull and mar_ap1 09:00
                                ' give ent midnight and sal 09:00, so this branch runs. At 08:00
                                ' no test fires and the result is True. At 10:00 sal is earlier
                                ' than now and the result is False.
                                If (sal > ent) Then
                                    Dim franja_o As Date
                                    franja_o = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    If horario_cierre <= franja_o And sal < horario_cierre Then
                                        pasada_cierre = False
                                        Exit Try

                                    End If

                                    If horario_cierre <= franja_o And ent > horario_cierre Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                If ent > horario_cierre Then
                                    pasada_cierre = False
                                    Exit Try
                                End If

                                ' As on Monday, an active schedule 2 turns a Tuesday schedule 1
                                ' True into a pass-through. ent and sal keep their Tuesday values
                                ' when schedule 2 starts, and schedule 2 decides the result.
                                If Not IsDBNull(rs1.Fields("activo2").Value) AndAlso rs1.Fields("activo2").Value.ToString = "True" Then Exit Try
                                If Not rs1 Is Nothing Then
                                    If rs1.State > 0 Then rs1.Close()
                                    rs1 = Nothing
                                End If

                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.2 - Pasada Cierre - Activo 1 -  Dia 2 -  Cuenta - " + cuenta_m2 + " num_part - " + num_part_m2 + "")
                        End Try


                        'miercoles
                        Try
                            ' Wednesday: same rules as Monday, with mie_ci1, mie_ap1 and
                            ' ret_sal_mie.
                            If inia = 3 Then
                                ' A mie_ci1 text that Date.Parse cannot read throws before ent is
                                ' assigned. ent and sal stay at midnight, and the Wednesday Catch
                                ' logs the error. If schedule 2 is active, it then starts from
                                ' those midnight values.
                                If IsDBNull(rs1.Fields("mie_ci1").Value) = False AndAlso Format(Date.Parse(rs1.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ent = Format(Date.Parse(rs1.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs1.Fields("ret_sal_mie").Value) = False And rs1.Fields("ret_sal_mie").Value.ToString <> "" Then
                                        If Format(Date.Parse(rs1.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ent = Format(Date.Parse(SumarHoras(rs1.Fields("mie_ci1").Value.ToString, rs1.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                ' mie_ap1 is read even when mie_ci1 was unset, because the two
                                ' columns are independent and either can be missing. Only the
                                ' pair's relative order decides which branch below runs.
                                If IsDBNull(rs1.Fields("mie_ap1").Value) = False AndAlso Format(Date.Parse(rs1.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    sal = Format(Date.Parse(rs1.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                If (sal > ent) Then
                                    Dim franja_o As Date
                                    franja_o = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    If horario_cierre <= franja_o And sal < horario_cierre Then
                                        pasada_cierre = False
                                        Exit Try

                                    End If

                                    If horario_cierre <= franja_o And ent > horario_cierre Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                If ent > horario_cierre Then
                                    pasada_cierre = False
                                    Exit Try
                                End If

                                If Not IsDBNull(rs1.Fields("activo2").Value) AndAlso rs1.Fields("activo2").Value.ToString = "True" Then Exit Try
                                If Not rs1 Is Nothing Then
                                    If rs1.State > 0 Then rs1.Close()
                                    rs1 = Nothing
                                End If

                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' From day 3 on, the log text reads "pasada_cierre - activo 1 - dia N"
                            ' instead of "Pasada Cierre - Activo 1 - Dia N - Cuenta". Searches of
                            ' the log must allow for both forms.
                            errors_log(ex.Message(), "Servicio Eventos - Module2.2 - pasada_cierre - activo 1 - dia 3 - " + cuenta_m2 + " num_part: " + num_part_m2 + "")
                        End Try

                        'jueves
                        Try
                            ' Thursday: same rules as Monday, with jue_ci1, jue_ap1 and
                            ' ret_sal_jue.
                            If inia = 4 Then
                                If IsDBNull(rs1.Fields("jue_ci1").Value) = False AndAlso Format(Date.Parse(rs1.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ent = Format(Date.Parse(rs1.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs1.Fields("ret_sal_jue").Value) = False And rs1.Fields("ret_sal_jue").Value.ToString <> "" Then
                                        If Format(Date.Parse(rs1.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' SumarHoras gets the raw column text, not the
                                            ' formatted time. Any date part stored in jue_ci1 or
                                            ' ret_sal_jue reaches it unchanged, and only its
                                            ' result is cut to the time of day.
                                            ent = Format(Date.Parse(SumarHoras(rs1.Fields("jue_ci1").Value.ToString, rs1.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss")
                                        End If


                                    End If
                                End If

                                If IsDBNull(rs1.Fields("jue_ap1").Value) = False AndAlso Format(Date.Parse(rs1.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    sal = Format(Date.Parse(rs1.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                ' If the SumarHoras result is later than jue_ap1, sal > ent turns
                                ' false and only the ent test below applies. The result is then
                                ' True from that shifted time until midnight, and the jue_ap1
                                ' bound has no effect.
                                If (sal > ent) Then
                                    Dim franja_o As Date
                                    franja_o = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    If horario_cierre <= franja_o And sal < horario_cierre Then
                                        pasada_cierre = False
                                        Exit Try

                                    End If

                                    If horario_cierre <= franja_o And ent > horario_cierre Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                If ent > horario_cierre Then
                                    pasada_cierre = False
                                    Exit Try
                                End If

                                If Not IsDBNull(rs1.Fields("activo2").Value) AndAlso rs1.Fields("activo2").Value.ToString = "True" Then Exit Try
                                If Not rs1 Is Nothing Then
                                    If rs1.State > 0 Then rs1.Close()
                                    rs1 = Nothing
                                End If

                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.2 - pasada_cierre - activo 1 - dia 4 - " + cuenta_m2 + " num_part: " + num_part_m2 + "")
                        End Try


                        'viernes
                        Try
                            ' Friday: same rules as Monday, with vie_ci1, vie_ap1 and ret_sal_vie.
                            If inia = 5 Then
                                If IsDBNull(rs1.Fields("vie_ci1").Value) = False AndAlso Format(Date.Parse(rs1.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ent = Format(Date.Parse(rs1.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs1.Fields("ret_sal_vie").Value) = False And rs1.Fields("ret_sal_vie").Value.ToString <> "" Then
                                        If Format(Date.Parse(rs1.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ent = Format(Date.Parse(SumarHoras(rs1.Fields("vie_ci1").Value.ToString, rs1.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If IsDBNull(rs1.Fields("vie_ap1").Value) = False AndAlso Format(Date.Parse(rs1.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    sal = Format(Date.Parse(rs1.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                If (sal > ent) Then
                                    Dim franja_o As Date
                                    franja_o = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    If horario_cierre <= franja_o And sal < horario_cierre Then
                                        pasada_cierre = False
                                        Exit Try

                                    End If

                                    If horario_cierre <= franja_o And ent > horario_cierre Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                If ent > horario_cierre Then
                                    pasada_cierre = False
                                    Exit Try
                                End If

                                ' When activo2 is active but vie_ci2 and vie_ap2 are unset,
                                ' schedule 2 repeats these same tests on the Friday schedule 1
                                ' values and reaches the same answer. The ret_sal_vie shift is not
                                ' applied a second time, because it sits inside the vie_ci2
                                ' branch.
                                If Not IsDBNull(rs1.Fields("activo2").Value) AndAlso rs1.Fields("activo2").Value.ToString = "True" Then Exit Try
                                If Not rs1 Is Nothing Then
                                    If rs1.State > 0 Then rs1.Close()
                                    rs1 = Nothing
                                End If

                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.2 - pasada_cierre - activo 1 - dia 5 - " + cuenta_m2 + " num_part: " + num_part_m2 + "")
                        End Try

                        'sabado
                        Try
                            ' Saturday: same rules as Monday, with sab_ci1, sab_ap1 and
                            ' ret_sal_sab.
                            If inia = 6 Then
                                ' A sab_ci1 stored with a date and a zero time formats to
                                ' "00:00:00" and is treated as unset, exactly like DBNull. ent
                                ' then stays at midnight for Saturday.
                                If IsDBNull(rs1.Fields("sab_ci1").Value) = False AndAlso Format(Date.Parse(rs1.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                    ent = Format(Date.Parse(rs1.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs1.Fields("ret_sal_sab").Value) = False And rs1.Fields("ret_sal_sab").Value.ToString <> "" Then
                                        If Format(Date.Parse(rs1.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ent = Format(Date.Parse(SumarHoras(rs1.Fields("sab_ci1").Value.ToString, rs1.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If IsDBNull(rs1.Fields("sab_ap1").Value) = False AndAlso Format(Date.Parse(rs1.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    sal = Format(Date.Parse(rs1.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                If (sal > ent) Then
                                    Dim franja_o As Date
                                    franja_o = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    If horario_cierre <= franja_o And sal < horario_cierre Then
                                        pasada_cierre = False
                                        Exit Try

                                    End If

                                    If horario_cierre <= franja_o And ent > horario_cierre Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                If ent > horario_cierre Then
                                    pasada_cierre = False
                                    Exit Try
                                End If

                                If Not IsDBNull(rs1.Fields("activo2").Value) AndAlso rs1.Fields("activo2").Value.ToString = "True" Then Exit Try
                                If Not rs1 Is Nothing Then
                                    If rs1.State > 0 Then rs1.Close()
                                    rs1 = Nothing
                                End If

                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.2 - pasada_cierre - activo 1 - dia 6 - " + cuenta_m2 + " num_part: " + num_part_m2 + "")
                        End Try

                        'domingo
                        Try
                            ' Sunday: same rules as Monday, with dom_ci1, dom_ap1 and ret_sal_dom.
                            If inia = 7 Then
                                ' Sunday is 7 only because the Weekday call above counts from
                                ' Monday. With the default first day, Sunday would be 1 and this
                                ' block would run on Saturdays.
                                If IsDBNull(rs1.Fields("dom_ci1").Value) = False AndAlso Format(Date.Parse(rs1.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ent = Format(Date.Parse(rs1.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs1.Fields("ret_sal_dom").Value) = False And rs1.Fields("ret_sal_dom").Value.ToString <> "" Then
                                        If Format(Date.Parse(rs1.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ent = Format(Date.Parse(SumarHoras(rs1.Fields("dom_ci1").Value.ToString, rs1.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If IsDBNull(rs1.Fields("dom_ap1").Value) = False AndAlso Format(Date.Parse(rs1.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    sal = Format(Date.Parse(rs1.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                If (sal > ent) Then
                                    Dim franja_o As Date
                                    franja_o = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    If horario_cierre <= franja_o And sal < horario_cierre Then
                                        pasada_cierre = False
                                        Exit Try

                                    End If

                                    If horario_cierre <= franja_o And ent > horario_cierre Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                If ent > horario_cierre Then
                                    pasada_cierre = False
                                    Exit Try
                                End If

                                If Not IsDBNull(rs1.Fields("activo2").Value) AndAlso rs1.Fields("activo2").Value.ToString = "True" Then Exit Try
                                If Not rs1 Is Nothing Then
                                    If rs1.State > 0 Then rs1.Close()
                                    rs1 = Nothing
                                End If

                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.2 - pasada_cierre - activo 1 - dia 7 - " + cuenta_m2 + " num_part: " + num_part_m2 + "")
                        End Try
                    End If

                End If
                ' Reached when activo1 is null or not "True", when today's schedule 1 block gave
                ' no True or found closing passed with schedule 2 active, or when it threw.
                ' Because ent and sal carry over, a ci2 or ap2 field
                ' holding midnight leaves the schedule 1 value in place.
                If IsDBNull(rs1.Fields("activo2").Value) = False Then
                    ' From here, a True or a False for today ends the method inside today's block.
                    ' Only a thrown error, or a day block whose inia does not match, lets control
                    ' pass to the closing code after the blocks.
                    If rs1.Fields("activo2").Value.ToString = "True" Then

                        'lunes
                        Try
                            ' Schedule 2 uses the same day rules as schedule 1, with lun_ci2 and
                            ' lun_ap2.
                            If inia = 1 Then
                                ' Example of carry-over: lun_ci1 18:00 and lun_ap1 22:00 from
                                ' schedule 1, with lun_ci2 DBNull and lun_ap2 23:00, give ent
                                ' 18:00 and sal 23:00 here. At 22:30, schedule 1 gave False
                                ' because sal 22:00 was past, but schedule 2 returns True.
                                If IsDBNull(rs1.Fields("lun_ci2").Value) = False AndAlso Format(Date.Parse(rs1.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ent = Format(Date.Parse(rs1.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                    ' Schedule 2 reads the same ret_sal_lun tolerance column as
                                    ' schedule 1; no separate tolerance exists per schedule.
                                    If IsDBNull(rs1.Fields("ret_sal_lun").Value) = False And rs1.Fields("ret_sal_lun").Value.ToString <> "" Then
                                        If Format(Date.Parse(rs1.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' If lun_ci2 is unset, this shift is skipped, because
                                            ' the test sits inside the lun_ci2 branch. ent keeps
                                            ' whatever schedule 1 computed, with or without its
                                            ' own ret_sal_lun shift.
                                            ent = Format(Date.Parse(SumarHoras(rs1.Fields("lun_ci2").Value.ToString, rs1.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If IsDBNull(rs1.Fields("lun_ap2").Value) = False AndAlso Format(Date.Parse(rs1.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    sal = Format(Date.Parse(rs1.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If (sal > ent) Then
                                    Dim franja_o As Date
                                    franja_o = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    ' Unlike schedule 1, a False here ends the method, so each
                                    ' False branch closes the recordset before Exit Function.
                                    If horario_cierre <= franja_o And sal < horario_cierre Then

                                        If Not rs1 Is Nothing Then
                                            If rs1.State > 0 Then rs1.Close()
                                            rs1 = Nothing
                                        End If
                                        pasada_cierre = False
                                        Exit Function

                                    End If

                                    If horario_cierre <= franja_o And ent > horario_cierre Then

                                        If Not rs1 Is Nothing Then
                                            If rs1.State > 0 Then rs1.Close()
                                            rs1 = Nothing
                                        End If
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                ' Example with an overnight schedule 2: lun_ci2 21:00 and lun_ap2
                                ' 02:00 leave sal before ent, so only this test applies. At 01:00
                                ' it returns False. At 21:30 the method returns True.
                                If ent > horario_cierre Then

                                    If Not rs1 Is Nothing Then
                                        If rs1.State > 0 Then rs1.Close()
                                        rs1 = Nothing
                                    End If
                                    pasada_cierre = False
                                    Exit Function

                                End If

                                ' Closed before the True return for the same reason as in schedule
                                ' 1.
                                If Not rs1 Is Nothing Then
                                    If rs1.State > 0 Then rs1.Close()
                                    rs1 = Nothing
                                End If

                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            ' An exception in a schedule 2 day is logged and then falls through to
                            ' the final False.
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.2 - pasada_cierre - activo 2 - dia 1 - " + cuenta_m2 + " num_part: " + num_part_m2 + "")
                        End Try

                        'martes
                        Try
                            ' Tuesday for schedule 2: mar_ci2 and mar_ap2 with the shared
                            ' ret_sal_mar.
                            If inia = 2 Then
                                ' When schedule 1 was inactive, ent and sal enter this block at
                                ' midnight. A Tuesday with only mar_ap2 set at 09:00 therefore
                                ' gives True from midnight until 09:00 and False after that.
                                If IsDBNull(rs1.Fields("mar_ci2").Value) = False AndAlso Format(Date.Parse(rs1.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ent = Format(Date.Parse(rs1.Fields("mar_ci2").Value.ToString), "HH:mm:ss")

                                    If IsDBNull(rs1.Fields("ret_sal_mar").Value) = False And rs1.Fields("ret_sal_mar").Value.ToString <> "" Then
                                        If Format(Date.Parse(rs1.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ent = Format(Date.Parse(SumarHoras(rs1.Fields("mar_ci2").Value.ToString, rs1.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss")
                                        End If

                                    End If
                                End If

                                If IsDBNull(rs1.Fields("mar_ap2").Value) = False AndAlso Format(Date.Parse(rs1.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    sal = Format(Date.Parse(rs1.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If (sal > ent) Then
                                    Dim franja_o As Date
                                    franja_o = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    If horario_cierre <= franja_o And sal < horario_cierre Then

                                        If Not rs1 Is Nothing Then
                                            If rs1.State > 0 Then rs1.Close()
                                            rs1 = Nothing
                                        End If
                                        pasada_cierre = False
                                        Exit Function

                                    End If

                                    If horario_cierre <= franja_o And ent > horario_cierre Then

                                        If Not rs1 Is Nothing Then
                                            If rs1.State > 0 Then rs1.Close()
                                            rs1 = Nothing
                                        End If
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                If ent > horario_cierre Then

                                    If Not rs1 Is Nothing Then
                                        If rs1.State > 0 Then rs1.Close()
                                        rs1 = Nothing
                                    End If
                                    pasada_cierre = False
                                    Exit Function

                                End If

                                If Not rs1 Is Nothing Then
                                    If rs1.State > 0 Then rs1.Close()
                                    rs1 = Nothing
                                End If

                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.2 - pasada_cierre - activo 2 - dia 2 - " + cuenta_m2 + " num_part: " + num_part_m2 + "")
                        End Try

                        'miercoles
                        Try
                            ' Wednesday for schedule 2: mie_ci2 and mie_ap2 with the shared
                            ' ret_sal_mie.
                            If inia = 3 Then
                                ' A schedule 1 True with activo2 active also arrives here.
                                ' Schedule 2 then decides alone, so a False from this block
                                ' replaces the earlier schedule 1 True.
                                If IsDBNull(rs1.Fields("mie_ci2").Value) = False AndAlso Format(Date.Parse(rs1.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ent = Format(Date.Parse(rs1.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs1.Fields("ret_sal_mie").Value) = False And rs1.Fields("ret_sal_mie").Value.ToString <> "" Then
                                        If Format(Date.Parse(rs1.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ent = Format(Date.Parse(SumarHoras(rs1.Fields("mie_ci2").Value.ToString, rs1.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss")
                                        End If

                                    End If
                                End If

                                ' An unset mie_ap2 keeps sal from mie_ap1 when schedule 1 ran
                                ' today. That can make sal > ent true here even though schedule 2
                                ' sets no upper bound of its own.
                                If IsDBNull(rs1.Fields("mie_ap2").Value) = False AndAlso Format(Date.Parse(rs1.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    sal = Format(Date.Parse(rs1.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If (sal > ent) Then
                                    Dim franja_o As Date
                                    franja_o = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    If horario_cierre <= franja_o And sal < horario_cierre Then

                                        If Not rs1 Is Nothing Then
                                            If rs1.State > 0 Then rs1.Close()
                                            rs1 = Nothing
                                        End If
                                        pasada_cierre = False
                                        Exit Function

                                    End If

                                    If horario_cierre <= franja_o And ent > horario_cierre Then

                                        If Not rs1 Is Nothing Then
                                            If rs1.State > 0 Then rs1.Close()
                                            rs1 = Nothing
                                        End If
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                If ent > horario_cierre Then

                                    If Not rs1 Is Nothing Then
                                        If rs1.State > 0 Then rs1.Close()
                                        rs1 = Nothing
                                    End If
                                    pasada_cierre = False
                                    Exit Function

                                End If

                                If Not rs1 Is Nothing Then
                                    If rs1.State > 0 Then rs1.Close()
                                    rs1 = Nothing
                                End If

                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.2 - pasada_cierre - activo 2 - dia 3 - " + cuenta_m2 + " num_part: " + num_part_m2 + "")
                        End Try

                        'jueves
                        Try
                            ' Thursday for schedule 2: jue_ci2 and jue_ap2 with the shared
                            ' ret_sal_jue.
                            If inia = 4 Then
                                ' A jue_ci2 that Date.Parse cannot read throws, and the Thursday
                                ' Catch logs it. The method then ends with the closing False, so a
                                ' True that schedule 1 found before passing control here is lost
                                ' as well.
                                If IsDBNull(rs1.Fields("jue_ci2").Value) = False AndAlso Format(Date.Parse(rs1.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ent = Format(Date.Parse(rs1.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs1.Fields("ret_sal_jue").Value) = False And rs1.Fields("ret_sal_jue").Value.ToString <> "" Then
                                        If Format(Date.Parse(rs1.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ent = Format(Date.Parse(SumarHoras(rs1.Fields("jue_ci2").Value.ToString, rs1.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If IsDBNull(rs1.Fields("jue_ap2").Value) = False AndAlso Format(Date.Parse(rs1.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    sal = Format(Date.Parse(rs1.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If (sal > ent) Then
                                    Dim franja_o As Date
                                    franja_o = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    If horario_cierre <= franja_o And sal < horario_cierre Then

                                        If Not rs1 Is Nothing Then
                                            If rs1.State > 0 Then rs1.Close()
                                            rs1 = Nothing
                                        End If
                                        pasada_cierre = False
                                        Exit Function

                                    End If

                                    If horario_cierre <= franja_o And ent > horario_cierre Then

                                        If Not rs1 Is Nothing Then
                                            If rs1.State > 0 Then rs1.Close()
                                            rs1 = Nothing
                                        End If
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                If ent > horario_cierre Then

                                    If Not rs1 Is Nothing Then
                                        If rs1.State > 0 Then rs1.Close()
                                        rs1 = Nothing
                                    End If
                                    pasada_cierre = False
                                    Exit Function

                                End If

                                If Not rs1 Is Nothing Then
                                    If rs1.State > 0 Then rs1.Close()
                                    rs1 = Nothing
                                End If

                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.2 - pasada_cierre - activo 2 - dia 4 - " + cuenta_m2 + " num_part: " + num_part_m2 + "")
                        End Try

                        'viernes
                        Try
                            ' Friday for schedule 2: vie_ci2 and vie_ap2 with the shared
                            ' ret_sal_vie.
                            If inia = 5 Then
                                ' Worked case: at 06:00, with schedule 1 off, vie_ci2 05:30, no
                                ' ret_sal_vie and vie_ap2 unset, ent is 05:30 and sal is midnight.
                                ' sal > ent fails and ent is not later than now, so the method
                                ' returns True.
                                If IsDBNull(rs1.Fields("vie_ci2").Value) = False AndAlso Format(Date.Parse(rs1.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ent = Format(Date.Parse(rs1.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs1.Fields("ret_sal_vie").Value) = False And rs1.Fields("ret_sal_vie").Value.ToString <> "" Then
                                        If Format(Date.Parse(rs1.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ent = Format(Date.Parse(SumarHoras(rs1.Fields("vie_ci2").Value.ToString, rs1.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If IsDBNull(rs1.Fields("vie_ap2").Value) = False AndAlso Format(Date.Parse(rs1.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    sal = Format(Date.Parse(rs1.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If (sal > ent) Then
                                    Dim franja_o As Date
                                    franja_o = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    If horario_cierre <= franja_o And sal < horario_cierre Then

                                        If Not rs1 Is Nothing Then
                                            If rs1.State > 0 Then rs1.Close()
                                            rs1 = Nothing
                                        End If
                                        pasada_cierre = False
                                        Exit Function

                                    End If

                                    If horario_cierre <= franja_o And ent > horario_cierre Then

                                        If Not rs1 Is Nothing Then
                                            If rs1.State > 0 Then rs1.Close()
                                            rs1 = Nothing
                                        End If
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                If ent > horario_cierre Then

                                    If Not rs1 Is Nothing Then
                                        If rs1.State > 0 Then rs1.Close()
                                        rs1 = Nothing
                                    End If
                                    pasada_cierre = False
                                    Exit Function

                                End If


                                If Not rs1 Is Nothing Then
                                    If rs1.State > 0 Then rs1.Close()
                                    rs1 = Nothing
                                End If

                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.2 - pasada_cierre - activo 2 - dia 5 - " + cuenta_m2 + " num_part: " + num_part_m2 + "")
                        End Try

                        'sabado
                        Try
                            ' Saturday for schedule 2: sab_ci2 and sab_ap2 with the shared
                            ' ret_sal_sab.
                            If inia = 6 Then
                                ' sab_ci2 is compared as formatted text after parsing, so "00:00"
                                ' and "00:00:00" both become "00:00:00" and count as unset.
                                If IsDBNull(rs1.Fields("sab_ci2").Value) = False AndAlso Format(Date.Parse(rs1.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ent = Format(Date.Parse(rs1.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs1.Fields("ret_sal_sab").Value) = False And rs1.Fields("ret_sal_sab").Value.ToString <> "" Then
                                        If Format(Date.Parse(rs1.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ent = Format(Date.Parse(SumarHoras(rs1.Fields("sab_ci2").Value.ToString, rs1.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If IsDBNull(rs1.Fields("sab_ap2").Value) = False AndAlso Format(Date.Parse(rs1.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    sal = Format(Date.Parse(rs1.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If (sal > ent) Then
                                    Dim franja_o As Date
                                    franja_o = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    If horario_cierre <= franja_o And sal < horario_cierre Then

                                        If Not rs1 Is Nothing Then
                                            If rs1.State > 0 Then rs1.Close()
                                            rs1 = Nothing
                                        End If
                                        pasada_cierre = False
                                        Exit Function

                                    End If

                                    If horario_cierre <= franja_o And ent > horario_cierre Then

                                        If Not rs1 Is Nothing Then
                                            If rs1.State > 0 Then rs1.Close()
                                            rs1 = Nothing
                                        End If
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                If ent > horario_cierre Then

                                    If Not rs1 Is Nothing Then
                                        If rs1.State > 0 Then rs1.Close()
                                        rs1 = Nothing
                                    End If
                                    pasada_cierre = False
                                    Exit Function

                                End If


                                If Not rs1 Is Nothing Then
                                    If rs1.State > 0 Then rs1.Close()
                                    rs1 = Nothing
                                End If

                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.2 - pasada_cierre - activo 2 - dia 6 - " + cuenta_m2 + " num_part: " + num_part_m2 + "")
                        End Try

                        'domingo
                        Try
                            ' Sunday for schedule 2: dom_ci2 and dom_ap2 with the shared
                            ' ret_sal_dom.
                            If inia = 7 Then
                                If IsDBNull(rs1.Fields("dom_ci2").Value) = False AndAlso Format(Date.Parse(rs1.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ent = Format(Date.Parse(rs1.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs1.Fields("ret_sal_dom").Value) = False And rs1.Fields("ret_sal_dom").Value.ToString <> "" Then
                                        If Format(Date.Parse(rs1.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ent = Format(Date.Parse(SumarHoras(rs1.Fields("dom_ci2").Value.ToString, rs1.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss")
                                        End If

                                    End If
                                End If

                                If IsDBNull(rs1.Fields("dom_ap2").Value) = False AndAlso Format(Date.Parse(rs1.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    sal = Format(Date.Parse(rs1.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If (sal > ent) Then
                                    Dim franja_o As Date
                                    franja_o = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    If horario_cierre <= franja_o And sal < horario_cierre Then

                                        If Not rs1 Is Nothing Then
                                            If rs1.State > 0 Then rs1.Close()
                                            rs1 = Nothing
                                        End If
                                        pasada_cierre = False
                                        Exit Function

                                    End If

                                    If horario_cierre <= franja_o And ent > horario_cierre Then

                                        If Not rs1 Is Nothing Then
                                            If rs1.State > 0 Then rs1.Close()
                                            rs1 = Nothing
                                        End If
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                ' Boundary: at 23:59:59 on Sunday, with ent set to any earlier
                                ' time, this test fails and the method returns True. A call one
                                ' second later falls on Monday, gets inia 1 and uses the Monday
                                ' columns instead.
                                If ent > horario_cierre Then

                                    If Not rs1 Is Nothing Then
                                        If rs1.State > 0 Then rs1.Close()
                                        rs1 = Nothing
                                    End If
                                    pasada_cierre = False
                                    Exit Function

                                End If

                                If Not rs1 Is Nothing Then
                                    If rs1.State > 0 Then rs1.Close()
                                    rs1 = Nothing
                                End If

                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' The Sunday schedule 2 log text has extra spaces after "dia 7", so a
                            ' log search for "dia 7 -" will not match this entry.
                            errors_log(ex.Message(), "Servicio Eventos - Module2.2 - pasada_cierre - activo 2 - dia 7     - " + cuenta_m2 + " num_part: " + num_part_m2 + "")
                        End Try
                    End If

                End If
            End If

            'cierra el recordset
            If Not rs1 Is Nothing Then
                ' Paths that reach here have not returned early: no row, no active schedule, a
                ' schedule 1 result with schedule 2 off, or a failed schedule 2 day. The recordset
                ' is still assigned on these paths and is closed before the final False.
                If rs1.State > 0 Then rs1.Close()
                rs1 = Nothing
            End If

            ' Reached in four cases: no matching row, no active schedule, schedule 1 gave no True
            ' while schedule 2 is off, or a schedule 2 day block failed.
            pasada_cierre = False
            Exit Function

        Catch ex As Exception
            ' Catches failures outside the day blocks, such as the query failing or an activo1 or
            ' activo2 column being missing. The caller always gets False from here.
            Err.Clear()
            ' This log text has no schedule or day label, which tells query and activo failures
            ' apart from day block failures in the log.
            errors_log(ex.Message(), "Servicio Eventos - Module2.2 - Pasada Cierre -  -  Cuenta - " + cuenta_m2 + " num_part - " + num_part_m2 + "")

            ' The recordset is closed on the error path too. State is checked because the failure
            ' may have happened before Open succeeded.
            If Not rs1 Is Nothing Then
                If rs1.State > 0 Then
                    ' Filter is reset before Close on this error path only. The normal close above
                    ' does not touch it.
                    rs1.Filter = ""
                    rs1.Close()
                End If
                rs1 = Nothing
            End If

            pasada_cierre = False
            Exit Function

        End Try

    End Function
#End Region

End Class
