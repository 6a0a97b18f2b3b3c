Imports System.ServiceProcess
Imports System
Imports System.Net.Sockets
Imports Microsoft.Win32
Imports System.Configuration.Install
Imports Microsoft.VisualBasic
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices.Marshal
Imports System.Windows.Forms.Form
Partial Module Module2_7

    ''' <summary>
    ''' Decides whether the current local time falls outside the opening hours stored for one
    ''' account and partition on today's weekday, and returns True only when it does. It reads the
    ''' matching horario row and checks window 1 (the *_ap1 and *_ci1 columns, enabled by activo1)
    ''' and then window 2 (the *_ap2 and *_ci2 columns, enabled by activo2). Each opening time can
    ''' be adjusted through RestarHoras with that day's ret_ing_* margin. Both windows share the ap1
    ''' and ci1 variables, and window 1 can pass the decision on to window 2 instead of returning.
    ''' Every path that does not return True explicitly ends with False, including a missing row and
    ''' logged errors.
    ''' </summary>
    Private Function fuera_apert(ByVal cuenta_m7 As String, ByVal num_part_m7 As String) As Boolean
        ' Dbs1 is closed and set to Nothing before each Exit Function and in both cleanup blocks
        ' at the end, so no path leaves the recordset open after the function returns.
        Dim Dbs1 As ADODB.Recordset = Nothing
        Try


            ' This is the default result. True is only returned through the Exit Function
            ' branches, because the code after the schedule checks sets the result back to False.
            fuera_apert = False
            'aqui obtengo el dia de la semana que esta ocurriendo el evento en formato de numero 1=lunes 2=martes - 6=sabado 7=domingo
            Dim día_s As Integer = Weekday(Now, vbMonday)
            ' Now is converted to local time, formatted as an HH:mm:ss string and converted back
            ' to a DateTime, which drops the calendar date. The schedule times go through the same
            ' string conversion, so the comparisons only look at the time of day. For example, an
            ' event at 14:05:09 on any date compares as 14:05:09.
            Dim ahora As DateTime = Format(CDate(Now.ToUniversalTime.ToLocalTime), "HH:mm:ss")
            Dbs1 = New ADODB.Recordset
            ' Builds the lookup for this account and partition, doubling any single quote in both
            ' values so they stay inside the SQL string literals. dbs is the connection the
            ' recordset opens on, and only the first returned row is ever read.
            Dbs1.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m7, "'", "''") & "' and num_part = '" & Replace(num_part_m7, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' When no row matches, every schedule check is skipped and the function returns False,
            ' so an account without a schedule is never reported as outside hours.
            If Not Dbs1.EOF Then
                Try
                    ' ap1 holds the opening time and ci1 the closing time of the window being
                    ' checked. Window 2 reuses both, so a value set by window 1 stays in place
                    ' when the matching window-2 column is null or midnight.
                    Dim ap1, ci1 As DateTime
                    ' DateTime.MinValue is earlier than any converted time. An opening that is
                    ' never set leaves ap1 > ahora false, while a closing that is never set leaves
                    ' ci1 < ahora true, so the event counts as after closing.
                    ap1 = DateTime.MinValue
                    ci1 = DateTime.MinValue
                    Dim dentro1 As Boolean = False
                    ' Window 1 is only checked when activo1 is not null and its text is exactly
                    ' "True", which is how a Boolean field prints. A null, False or any other text
                    ' skips straight to the window-2 section.
                    If Not IsDBNull(Dbs1.Fields("activo1").Value) Then
                        If Dbs1.Fields("activo1").Value.ToString = "True" Then


                            ' Each weekday block runs only when día_s matches its number, so at
                            ' most one of the seven blocks of a window does any work and the rest
                            ' are passed over.
                            If día_s = 1 Then 'lunes
                                ' An exception inside a day block is caught at the end of that
                                ' block. This abandons only window 1 for today, after logging, and
                                ' window 2 is still checked.
                                Try

                                    If Not IsDBNull(Dbs1.Fields("lun_ap1").Value) Then
                                        ' A stored time of exactly 00:00:00 means no opening is
                                        ' set, so ap1 keeps its earlier value. The text is parsed
                                        ' and reformatted before the comparison, so a field
                                        ' reading 8:00 compares as 08:00:00.
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("lun_ap1").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap1 = Format(DateTime.Parse(Dbs1.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' When the Monday margin ret_ing_lun is present and not
                                    ' midnight, it overrides the plain opening time assigned just
                                    ' above.
                                    If Not IsDBNull(Dbs1.Fields("ret_ing_lun").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' RestarHoras receives the raw texts of lun_ap1 and
                                            ' the margin. Its result is parsed and reformatted to
                                            ' HH:mm:ss before it becomes the new ap1.
                                            ap1 = Format(DateTime.Parse(RestarHoras(Dbs1.Fields("lun_ap1").Value.ToString, Dbs1.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    ' The closing time is read the same way. A null or midnight
                                    ' lun_ci1 keeps ci1 at its earlier value, which for window 1
                                    ' is MinValue, so every event then counts as after closing.
                                    If Not IsDBNull(Dbs1.Fields("lun_ci1").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("lun_ci1").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ci1 = Format(DateTime.Parse(Dbs1.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' The event is outside window 1 when the opening is set to
                                    ' midnight, when now is before the opening (ap1 > ahora), or
                                    ' when now is after the closing (ci1 < ahora). A time exactly
                                    ' on either edge counts as inside. Example: with opening
                                    ' 08:00, closing 13:00 and now 12:59:59, every test fails and
                                    ' the event is inside window 1.
                                    If IsDBNull(Dbs1.Fields("lun_ap1").Value) OrElse Format(DateTime.Parse(Dbs1.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or ap1 > ahora Or ci1 < ahora Then
                                        ' When window 2 is active and the event came after window
                                        ' 1 closed, the decision is handed to window 2 instead of
                                        ' returning True here.
                                        If Not IsDBNull(Dbs1.Fields("activo2").Value) Then
                                            If Dbs1.Fields("activo2").Value.ToString = "True" Then
                                                If ci1 < ahora Then
                                                    ' Exit Try leaves only this Monday block, so flow
                                                    ' resumes at the window-2 section. Example: with
                                                    ' window 1 at 08:00-13:00 and window 2 at
                                                    ' 16:00-20:00, an event at 17:00 is inside window 2
                                                    ' and the function returns False. An event at 14:00
                                                    ' meets ap1 16:00 > 14:00 there and returns True.
                                                    Exit Try

                                                End If

                                            End If
                                        End If
                                        ' Reached when the event is outside window 1 and was not
                                        ' handed on, which includes events before the opening even
                                        ' when window 2 is active. For example, opening 08:00 and
                                        ' now 07:30 returns True here without looking at window 2.
                                        ' The recordset is closed first because Exit Function
                                        ' skips the cleanup at the end.
                                        Dbs1.Close()
                                        Dbs1 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    ' Clears the Err object that Visual Basic fills in when the
                                    ' exception is caught, before the failure is logged.
                                    Err.Clear()
                                    ' The context text names window 1, day 1, the account and the
                                    ' partition. After logging, the function does not return here;
                                    ' it carries on to the window-2 section.
                                    Call errors_log(ex.Message, "Servicio Eventos - Module2.7 - Fuerta Apert - activo 1 - dia 1 - " & cuenta_m7 & " -  num_part: " & num_part_m7)
                                End Try
                            End If
                            ' Tuesday repeats the Monday logic with the mar_* columns and the
                            ' ret_ing_mar margin. Only the column names and the day number in the
                            ' log text differ.
                            If día_s = 2 Then 'martes
                                Try
                                    If Not IsDBNull(Dbs1.Fields("mar_ap1").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("mar_ap1").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap1 = Format(DateTime.Parse(Dbs1.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(Dbs1.Fields("ret_ing_mar").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' This assignment runs after the plain opening
                                            ' assignment, so with mar_ap1 at 09:00 and a
                                            ' non-midnight margin, ap1 ends up as the RestarHoras
                                            ' result rather than 09:00.
                                            ap1 = Format(DateTime.Parse(RestarHoras(Dbs1.Fields("mar_ap1").Value.ToString, Dbs1.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(Dbs1.Fields("mar_ci1").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("mar_ci1").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ci1 = Format(DateTime.Parse(Dbs1.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' The same outside test as Monday. With mar_ci1 at 18:00 and
                                    ' now 18:00:01, ci1 < ahora is true, so the event is after
                                    ' window 1 closes.
                                    If IsDBNull(Dbs1.Fields("mar_ap1").Value) OrElse Format(DateTime.Parse(Dbs1.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or ap1 > ahora Or ci1 < ahora Then
                                        If Not IsDBNull(Dbs1.Fields("activo2").Value) Then
                                            If Dbs1.Fields("activo2").Value.ToString = "True" Then
                                                ' Only an event after closing is handed to window 2.
                                                ' An event before the opening on a day with window 2
                                                ' active still returns True just below.
                                                If ci1 < ahora Then
                                                    Exit Try

                                                End If
                                            End If
                                        End If
                                        ' Closes the recordset and returns True, bypassing window
                                        ' 2 and the final cleanup.
                                        Dbs1.Close()
                                        Dbs1 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True

                                Catch ex As Exception

                                    Err.Clear()
                                    ' Logged with day 2 in the context text. The function then
                                    ' continues to window 2 instead of returning.
                                    Call errors_log(ex.Message, "Servicio Eventos - Module2.7 - Fuerta Apert - activo 1 - dia 2 - " & cuenta_m7 & " -  num_part: " & num_part_m7)
                                End Try
                            End If
                            ' Wednesday uses the mie_* columns and the ret_ing_mie margin for
                            ' window 1.
                            If día_s = 3 Then 'miercoles
                                Try
                                    If Not IsDBNull(Dbs1.Fields("mie_ap1").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("mie_ap1").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap1 = Format(DateTime.Parse(Dbs1.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(Dbs1.Fields("ret_ing_mie").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap1 = Format(DateTime.Parse(RestarHoras(Dbs1.Fields("mie_ap1").Value.ToString, Dbs1.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(Dbs1.Fields("mie_ci1").Value) Then
                                        ' Here the closing field's raw text is compared with
                                        ' 00:00:00 without being parsed first, so it counts as
                                        ' unset only when its text reads exactly 00:00:00.
                                        If Not (Dbs1.Fields("mie_ci1").Value.ToString) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ci1 = Format(DateTime.Parse(Dbs1.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Example for Wednesday: a mie_ap1 of 00:00:00 makes the
                                    ' second test true, so the day has no window-1 opening, and
                                    ' the event counts as outside unless it is handed on to window
                                    ' 2.
                                    If IsDBNull(Dbs1.Fields("mie_ap1").Value) OrElse Format(DateTime.Parse(Dbs1.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or ap1 > ahora Or ci1 < ahora Then
                                        If Not IsDBNull(Dbs1.Fields("activo2").Value) Then
                                            If Dbs1.Fields("activo2").Value.ToString = "True" Then
                                                If ci1 < ahora Then
                                                    ' As on Monday, a Wednesday event that comes after
                                                    ' window 1 closes is left for window 2 to decide.
                                                    Exit Try

                                                End If
                                            End If
                                        End If
                                        ' Returns True for a Wednesday event that is outside
                                        ' window 1 and was not handed on.
                                        Dbs1.Close()
                                        Dbs1 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True

                                Catch ex As Exception

                                    Err.Clear()
                                    ' Logged with day 3 in the context text, after which the
                                    ' window-2 section still runs.
                                    Call errors_log(ex.Message, "Servicio Eventos - Module2.7 - Fuerta Apert - activo 1 - dia 3 - " & cuenta_m7 & " -  num_part: " & num_part_m7)
                                End Try
                            End If
                            ' Thursday uses the jue_* columns and the ret_ing_jue margin for
                            ' window 1.
                            If día_s = 4 Then 'jueves
                                Try
                                    If Not IsDBNull(Dbs1.Fields("jue_ap1").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("jue_ap1").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap1 = Format(DateTime.Parse(Dbs1.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(Dbs1.Fields("ret_ing_jue").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' A non-midnight ret_ing_jue replaces the plain
                                            ' Thursday opening with the RestarHoras result of
                                            ' jue_ap1 and the margin.
                                            ap1 = Format(DateTime.Parse(RestarHoras(Dbs1.Fields("jue_ap1").Value.ToString, Dbs1.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(Dbs1.Fields("jue_ci1").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("jue_ci1").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ci1 = Format(DateTime.Parse(Dbs1.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Example: with jue_ap1 07:00, jue_ci1 15:00, no margin and
                                    ' now 06:59, ap1 > ahora is true, so the event is before the
                                    ' opening and outside window 1.
                                    If IsDBNull(Dbs1.Fields("jue_ap1").Value) OrElse Format(DateTime.Parse(Dbs1.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or ap1 > ahora Or ci1 < ahora Then
                                        If Not IsDBNull(Dbs1.Fields("activo2").Value) Then
                                            If Dbs1.Fields("activo2").Value.ToString = "True" Then
                                                If ci1 < ahora Then
                                                    ' An event after closing goes on to window 2 when
                                                    ' activo2 is "True"; the 06:59 case above is not
                                                    ' handed on and returns True.
                                                    Exit Try
                                                End If
                                            End If
                                        End If
                                        ' Closes the recordset and returns True for Thursday.
                                        Dbs1.Close()
                                        Dbs1 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True

                                Catch ex As Exception

                                    Err.Clear()
                                    ' Logged with day 4 in the context text, after which the
                                    ' window-2 section still runs.
                                    Call errors_log(ex.Message, "Servicio Eventos - Module2.7 - Fuerta Apert - activo 1 - dia 4 - " & cuenta_m7 & " -  num_part: " & num_part_m7)
                                End Try
                            End If
                            ' Friday uses the vie_* columns and the ret_ing_vie margin for window
                            ' 1.
                            If día_s = 5 Then 'viernes
                                Try
                                    If Not IsDBNull(Dbs1.Fields("vie_ap1").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("vie_ap1").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap1 = Format(DateTime.Parse(Dbs1.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(Dbs1.Fields("ret_ing_vie").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The margin result always overrides the plain Friday
                                            ' opening whenever ret_ing_vie is present and not
                                            ' midnight.
                                            ap1 = Format(DateTime.Parse(RestarHoras(Dbs1.Fields("vie_ap1").Value.ToString, Dbs1.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(Dbs1.Fields("vie_ci1").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("vie_ci1").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ci1 = Format(DateTime.Parse(Dbs1.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Example: if vie_ci1 is null, ci1 stays at MinValue, so ci1 <
                                    ' ahora is true for any time of day and the Friday event is
                                    ' always after closing for window 1.
                                    If IsDBNull(Dbs1.Fields("vie_ap1").Value) OrElse Format(DateTime.Parse(Dbs1.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or ap1 > ahora Or ci1 < ahora Then
                                        If Not IsDBNull(Dbs1.Fields("activo2").Value) Then
                                            If Dbs1.Fields("activo2").Value.ToString = "True" Then
                                                If ci1 < ahora Then
                                                    ' In that case, an active window 2 still gets the
                                                    ' final say, because the event is after closing.
                                                    Exit Try

                                                End If
                                            End If
                                        End If
                                        ' Closes the recordset and returns True for Friday.
                                        Dbs1.Close()
                                        Dbs1 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True

                                Catch ex As Exception
                                    Err.Clear()
                                    ' Logged with day 5 in the context text, after which the
                                    ' window-2 section still runs.
                                    Call errors_log(ex.Message, "Servicio Eventos - Module2.7 - Fuerta Apert - activo 1 - dia 5 - " & cuenta_m7 & " -  num_part: " & num_part_m7)
                                End Try
                            End If
                            ' Saturday uses the sab_* columns and the ret_ing_sab margin for
                            ' window 1.
                            If día_s = 6 Then 'sabado
                                Try
                                    If Not IsDBNull(Dbs1.Fields("sab_ap1").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("sab_ap1").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap1 = Format(DateTime.Parse(Dbs1.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(Dbs1.Fields("ret_ing_sab").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap1 = Format(DateTime.Parse(RestarHoras(Dbs1.Fields("sab_ap1").Value.ToString, Dbs1.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(Dbs1.Fields("sab_ci1").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("sab_ci1").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ci1 = Format(DateTime.Parse(Dbs1.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' The same four-way outside test as the other days, applied to
                                    ' the Saturday values.
                                    If IsDBNull(Dbs1.Fields("sab_ap1").Value) OrElse Format(DateTime.Parse(Dbs1.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or ap1 > ahora Or ci1 < ahora Then
                                        If Not IsDBNull(Dbs1.Fields("activo2").Value) Then
                                            If Dbs1.Fields("activo2").Value.ToString = "True" Then
                                                If ci1 < ahora Then
                                                    ' Saturday events after window 1 closes are left for
                                                    ' window 2 when it is active.
                                                    Exit Try

                                                End If
                                            End If
                                        End If
                                        ' Closes the recordset and returns True for Saturday.
                                        Dbs1.Close()
                                        Dbs1 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True

                                Catch ex As Exception
                                    Err.Clear()
                                    ' Logged with day 6 in the context text, after which the
                                    ' window-2 section still runs.
                                    Call errors_log(ex.Message, "Servicio Eventos - Module2.7 - Fuerta Apert - activo 1 - dia 6 - " & cuenta_m7 & " -  num_part: " & num_part_m7)
                                End Try
                            End If
                            ' Sunday uses the dom_* columns and the ret_ing_dom margin for window
                            ' 1.
                            If día_s = 7 Then 'domingo
                                Try
                                    If Not IsDBNull(Dbs1.Fields("dom_ap1").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("dom_ap1").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap1 = Format(DateTime.Parse(Dbs1.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(Dbs1.Fields("ret_ing_dom").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap1 = Format(DateTime.Parse(RestarHoras(Dbs1.Fields("dom_ap1").Value.ToString, Dbs1.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(Dbs1.Fields("dom_ci1").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("dom_ci1").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ci1 = Format(DateTime.Parse(Dbs1.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' The same outside test, applied to the Sunday values.
                                    If IsDBNull(Dbs1.Fields("dom_ap1").Value) OrElse Format(DateTime.Parse(Dbs1.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or ap1 > ahora Or ci1 < ahora Then
                                        If Not IsDBNull(Dbs1.Fields("activo2").Value) Then
                                            If Dbs1.Fields("activo2").Value.ToString = "True" Then
                                                If ci1 < ahora Then
                                                    ' Sunday events after window 1 closes are left for
                                                    ' window 2 when it is active.
                                                    Exit Try

                                                End If
                                            End If
                                        End If
                                        ' Closes the recordset and returns True for Sunday.
                                        Dbs1.Close()
                                        Dbs1 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True

                                Catch ex As Exception
                                    Err.Clear()
                                    ' Logged with day 7 in the context text, after which the
                                    ' window-2 section still runs.
                                    Call errors_log(ex.Message, "Servicio Eventos - Module2.7 - Fuerta Apert - activo 1- dia 7 - " & cuenta_m7 & " -  num_part: " & num_part_m7)
                                End Try
                            End If

                        End If
                    End If
                    ' An event inside today's window 1 is inside hours; window 2 is not checked.
                    If dentro1 Then
                        Dbs1.Close()
                        Dbs1 = Nothing
                        Exit Function
                    End If
                    'end de parcional 1
                    ' inicio de parcional 2
                    If Not IsDBNull(Dbs1.Fields("activo2").Value) Then
                        ' Window 2 runs whenever activo2 reads "True", for every event that window
                        ' 1 did not decide: events handed on, and events where window 1 was
                        ' inactive or failed. Its outcome is final, with no further hand-off.
                        If Dbs1.Fields("activo2").Value.ToString = "True" Then


                            ' Monday's window 2 reads lun_ap2 and lun_ci2 but shares the
                            ' ret_ing_lun margin with window 1.
                            If día_s = 1 Then 'lunes
                                Try
                                    ' ap1 is only overwritten when lun_ap2 is set and not
                                    ' midnight. Otherwise it keeps window 1's opening, or its
                                    ' margin-adjusted value.
                                    If Not IsDBNull(Dbs1.Fields("lun_ap2").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("lun_ap2").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap1 = Format(DateTime.Parse(Dbs1.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(Dbs1.Fields("ret_ing_lun").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The same Monday margin is applied to the second
                                            ' opening through RestarHoras and replaces the value
                                            ' assigned just above.
                                            ap1 = Format(DateTime.Parse(RestarHoras(Dbs1.Fields("lun_ap2").Value.ToString, Dbs1.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    ' ci1 likewise keeps window 1's closing when lun_ci2 is null
                                    ' or midnight. For example, a window-1 closing of 13:00 with
                                    ' lun_ci2 null leaves 13:00 as the limit for this test.
                                    If Not IsDBNull(Dbs1.Fields("lun_ci2").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("lun_ci2").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ci1 = Format(DateTime.Parse(Dbs1.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Outside window 2 returns True; inside falls through to the
                                    ' cleanup and returns False. Example: with lun_ap2 16:00,
                                    ' lun_ci2 20:00 and no margin, now 20:30 gives ci1 < ahora and
                                    ' returns True, while now 18:00 passes every test and returns
                                    ' False.
                                    If IsDBNull(Dbs1.Fields("lun_ap2").Value) OrElse Format(DateTime.Parse(Dbs1.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or ap1 > ahora Or ci1 < ahora Then

                                        ' The recordset must be closed here because Exit Function
                                        ' skips the cleanup at the end.
                                        Dbs1.Close()
                                        Dbs1 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' Window-2 errors are logged with "activo 2" in the text, and
                                    ' the function then returns False through the cleanup.
                                    Call errors_log(ex.Message, "Servicio Eventos - Module2.7 - Fuerta Apert - activo 2 - dia 1 - " & cuenta_m7 & " -  num_part: " & num_part_m7)
                                End Try
                            End If
                            ' Tuesday's window 2 uses mar_ap2 and mar_ci2 with the shared
                            ' ret_ing_mar margin.
                            If día_s = 2 Then 'martes
                                Try
                                    If Not IsDBNull(Dbs1.Fields("mar_ap2").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("mar_ap2").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap1 = Format(DateTime.Parse(Dbs1.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(Dbs1.Fields("ret_ing_mar").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap1 = Format(DateTime.Parse(RestarHoras(Dbs1.Fields("mar_ap2").Value.ToString, Dbs1.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(Dbs1.Fields("mar_ci2").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("mar_ci2").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ci1 = Format(DateTime.Parse(Dbs1.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Example: with mar_ap2 15:00, mar_ci2 19:00 and now 14:00,
                                    ' ap1 > ahora is true and the event is reported as outside.
                                    If IsDBNull(Dbs1.Fields("mar_ap2").Value) OrElse Format(DateTime.Parse(Dbs1.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or ap1 > ahora Or ci1 < ahora Then

                                        ' Closes the recordset and returns True for Tuesday's
                                        ' window 2.
                                        Dbs1.Close()
                                        Dbs1 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' Logged with window 2, day 2. The function then returns False
                                    ' through the cleanup.
                                    Call errors_log(ex.Message, "Servicio Eventos - Module2.7 - Fuerta Apert - activo 2 - dia 2 - " & cuenta_m7 & " -  num_part: " & num_part_m7)
                                End Try
                            End If
                            ' Wednesday's window 2 uses mie_ap2 and mie_ci2 with the shared
                            ' ret_ing_mie margin. Here the closing is parsed before the midnight
                            ' check, as on the other days.
                            If día_s = 3 Then 'miercoles
                                Try
                                    If Not IsDBNull(Dbs1.Fields("mie_ap2").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("mie_ap2").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap1 = Format(DateTime.Parse(Dbs1.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(Dbs1.Fields("ret_ing_mie").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap1 = Format(DateTime.Parse(RestarHoras(Dbs1.Fields("mie_ap2").Value.ToString, Dbs1.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(Dbs1.Fields("mie_ci2").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("mie_ci2").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ci1 = Format(DateTime.Parse(Dbs1.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' A Wednesday event between the second opening and closing
                                    ' passes every test and ends as False.
                                    If IsDBNull(Dbs1.Fields("mie_ap2").Value) OrElse Format(DateTime.Parse(Dbs1.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or ap1 > ahora Or ci1 < ahora Then

                                        ' Closes the recordset and returns True for Wednesday's
                                        ' window 2.
                                        Dbs1.Close()
                                        Dbs1 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch ex As Exception

                                    Err.Clear()
                                    ' Logged with window 2, day 3, then the function returns
                                    ' False.
                                    Call errors_log(ex.Message, "Servicio Eventos - Module2.7 - Fuerta Apert - activo 2 - dia 3 - " & cuenta_m7 & " -  num_part: " & num_part_m7)
                                End Try
                            End If
                            ' Thursday's window 2 uses jue_ap2 and jue_ci2 with the shared
                            ' ret_ing_jue margin.
                            If día_s = 4 Then 'jueves
                                Try
                                    If Not IsDBNull(Dbs1.Fields("jue_ap2").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("jue_ap2").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap1 = Format(DateTime.Parse(Dbs1.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(Dbs1.Fields("ret_ing_jue").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap1 = Format(DateTime.Parse(RestarHoras(Dbs1.Fields("jue_ap2").Value.ToString, Dbs1.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(Dbs1.Fields("jue_ci2").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("jue_ci2").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ci1 = Format(DateTime.Parse(Dbs1.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' A midnight jue_ap2 makes the second test true, so Thursday
                                    ' has no second window and the event is outside.
                                    If IsDBNull(Dbs1.Fields("jue_ap2").Value) OrElse Format(DateTime.Parse(Dbs1.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or ap1 > ahora Or ci1 < ahora Then

                                        ' Closes the recordset and returns True for Thursday's
                                        ' window 2.
                                        Dbs1.Close()
                                        Dbs1 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' Logged with window 2, day 4, then the function returns
                                    ' False.
                                    Call errors_log(ex.Message, "Servicio Eventos - Module2.7 - Fuerta Apert - activo 2 - dia 4 - " & cuenta_m7 & " -  num_part: " & num_part_m7)
                                End Try
                            End If
                            ' Friday's window 2 uses vie_ap2 and vie_ci2 with the shared
                            ' ret_ing_vie margin.
                            If día_s = 5 Then 'viernes
                                Try
                                    If Not IsDBNull(Dbs1.Fields("vie_ap2").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("vie_ap2").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap1 = Format(DateTime.Parse(Dbs1.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(Dbs1.Fields("ret_ing_vie").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap1 = Format(DateTime.Parse(RestarHoras(Dbs1.Fields("vie_ap2").Value.ToString, Dbs1.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(Dbs1.Fields("vie_ci2").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("vie_ci2").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ci1 = Format(DateTime.Parse(Dbs1.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' The same outside test, applied to the second Friday window.
                                    If IsDBNull(Dbs1.Fields("vie_ap2").Value) OrElse Format(DateTime.Parse(Dbs1.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or ap1 > ahora Or ci1 < ahora Then

                                        ' Closes the recordset and returns True for Friday's
                                        ' window 2.
                                        Dbs1.Close()
                                        Dbs1 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' Logged with window 2, day 5, then the function returns
                                    ' False.
                                    Call errors_log(ex.Message, "Servicio Eventos - Module2.7 - Fuerta Apert - activo 2 - dia 5 - " & cuenta_m7 & " -  num_part: " & num_part_m7)
                                End Try
                            End If
                            ' Saturday's window 2 uses sab_ap2 and sab_ci2 with the shared
                            ' ret_ing_sab margin.
                            If día_s = 6 Then 'sabado
                                Try
                                    If Not IsDBNull(Dbs1.Fields("sab_ap2").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("sab_ap2").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap1 = Format(DateTime.Parse(Dbs1.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(Dbs1.Fields("ret_ing_sab").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap1 = Format(DateTime.Parse(RestarHoras(Dbs1.Fields("sab_ap2").Value.ToString, Dbs1.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(Dbs1.Fields("sab_ci2").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("sab_ci2").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ci1 = Format(DateTime.Parse(Dbs1.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' The same outside test, applied to the second Saturday
                                    ' window.
                                    If IsDBNull(Dbs1.Fields("sab_ap2").Value) OrElse Format(DateTime.Parse(Dbs1.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or ap1 > ahora Or ci1 < ahora Then

                                        ' Closes the recordset and returns True for Saturday's
                                        ' window 2.
                                        Dbs1.Close()
                                        Dbs1 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' Logged with window 2, day 6, then the function returns
                                    ' False.
                                    Call errors_log(ex.Message, "Servicio Eventos - Module2.7 - Fuerta Apert - activo 2 - dia 6 - " & cuenta_m7 & " -  num_part: " & num_part_m7)
                                End Try
                            End If
                            ' Sunday's window 2 uses dom_ap2 and dom_ci2 with the shared
                            ' ret_ing_dom margin.
                            If día_s = 7 Then 'domingo
                                Try
                                    If Not IsDBNull(Dbs1.Fields("dom_ap2").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("dom_ap2").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap1 = Format(DateTime.Parse(Dbs1.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(Dbs1.Fields("ret_ing_dom").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap1 = Format(DateTime.Parse(RestarHoras(Dbs1.Fields("dom_ap2").Value.ToString, Dbs1.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(Dbs1.Fields("dom_ci2").Value) Then
                                        If Not (Format(DateTime.Parse(Dbs1.Fields("dom_ci2").Value.ToString), "HH:mm:ss")) = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ci1 = Format(DateTime.Parse(Dbs1.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' The same outside test, applied to the second Sunday window.
                                    If IsDBNull(Dbs1.Fields("dom_ap2").Value) OrElse Format(DateTime.Parse(Dbs1.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or ap1 > ahora Or ci1 < ahora Then

                                        ' Closes the recordset and returns True for Sunday's
                                        ' window 2.
                                        Dbs1.Close()
                                        Dbs1 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' Logged with window 2, day 7, then the function returns
                                    ' False.
                                    Call errors_log(ex.Message, "Servicio Eventos - Module2.7 - Fuerta Apert - activo 2 - dia 7 - " & cuenta_m7 & " -  num_part: " & num_part_m7)
                                End Try
                            End If

                        End If
                    End If
                ' fin de parcial 2
                Catch ex As Exception
                    ' Catches failures outside the per-day handlers, such as a failing lookup of
                    ' activo1 or activo2.
                    Err.Clear()
                    ' This failure goes to eventlog_control rather than errors_log, and the
                    ' function still ends with False.
                    eventlog_control.WriteEntry("Fuera de Apertura Total - " & ex.Message)
                End Try
            End If


            If Not Dbs1 Is Nothing Then
                ' In ADODB a closed recordset has state 0, so any higher state means it is still
                ' open and is closed before release.
                If Dbs1.State > 0 Then
                    Dbs1.Close()
                End If
                Dbs1 = Nothing
            End If

            ' Reached when the event is inside the window that decided it, when no schedule row
            ' exists, or when neither window is active; all of these return False.
            fuera_apert = False
        Catch ex As Exception
            ' Handles failures outside the inner handlers, such as Open failing on the query or
            ' the connection. The recordset is closed only if it actually reached an open state.
            If Not Dbs1 Is Nothing Then
                If Dbs1.State > 0 Then
                    Dbs1.Close()
                End If
                Dbs1 = Nothing
            End If
            ' Logged with only the function name as context, since the failure may come before any
            ' schedule data is read.
            Call errors_log(ex.Message, "Servicio Eventos - Module2.7 - fuera_apert")
            Err.Clear()
            ' An error always yields False, so a failed check never reports an event as outside
            ' opening hours.
            fuera_apert = False
        End Try
    End Function

End Module
