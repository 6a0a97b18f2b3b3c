' Decides, for the cuenta_mst and num_part pair given, whether today's scheduled opening or
' closing time in the horario table has already passed, and returns True or False. pasada_apert
' reads one schedule row and picks today's columns by weekday, with Monday first. It then compares
' those times of day against the current local time. Shift 1 is checked first: it either returns
' True or hands over to shift 2 when shift 2 is active and shift 1's closing has passed. Shift 2
' is checked last with the same tests. The locals fecha and fecha3 are shared by both shifts, and
' every exit path closes the recordset.
Partial Module Module2_8

   ''' <summary>
   ''' Returns True when, for today's weekday, a shift's opening is unset (null or 00:00:00), its
   ''' effective opening is earlier than now, or its closing is earlier than now. Returns False when
   ''' no row matches, when neither shift reaches that result, or when an error escapes the weekday
   ''' blocks. Both arguments go into the query text with each single quote doubled.
   ''' </summary>
   Private Function pasada_apert(ByVal cuenta_m8 As String, ByVal num_part_m8 As String) As Boolean
      ' fecha holds the effective opening (the opening plus tolerance when one is set) and fecha3
      ' holds the closing. Neither is reset between shift 1 and shift 2, so a shift 2 column that
      ' is null or 00:00:00 leaves the shift 1 value in place. Until assigned, both keep the Date
      ' default, which is the smallest Date value.
      Dim fecha As Date
      Dim fecha3 As Date
      Dim rs As New ADODB.Recordset
      Dim i As Integer
      ' fecha2 is the current time of day, the value every opening and closing is compared
      ' against.
      Dim fecha2 As Date

      ' False is the result unless a branch sets True and exits at once; none of the Catch blocks
      ' changes it.
      pasada_apert = False
      Try
         ' Weekday with FirstDayOfWeek.Monday gives 1 for Monday through 7 for Sunday, which
         ' selects the lun, mar, mie, jue, vie, sab or dom columns below.
         i = Weekday(Now, FirstDayOfWeek.Monday)
         Dim utcNow As Date = Now
         ' Converting to UTC and back to local time ends at the local clock time again, so fecha2
         ' follows the machine's local time zone.
         Dim FechaUTC As Date = utcNow.ToUniversalTime()
         Dim FechaLocal As Date = FechaUTC.ToLocalTime()
         ' Formatting to HH:mm:ss and converting back to Date drops the date part. Every schedule
         ' value goes through the same Format, so each comparison is between times of day, for
         ' example 08:00:00 against 08:20:00.
         fecha2 = Format(FechaLocal, "HH:mm:ss")
         ' Reads the schedule row for this cuenta_mst and num_part through the module's dbs
         ' connection with a read-only lock; only the first matching row is examined.
         rs.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m8, "'", "''") & "' and num_part = '" & Replace(num_part_m8, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
         ' With no matching row, both shifts are skipped and the function returns False.
         If rs.EOF = False Then
            ' A null activo1 skips shift 1 entirely. The flag is compared as the text "True",
            ' which is how a true Boolean field value prints.
            If Not IsDBNull(rs.Fields("activo1").Value) Then
               If rs.Fields("activo1").Value.ToString = "True" Then
                  ' Each weekday block has its own Try, so a value that DateTime.Parse rejects is
                  ' logged and flow moves on to the shift 2 check instead of leaving the function.
                  If i = 1 Then
                     Try
                        ' AndAlso keeps a null lun_ap1 away from DateTime.Parse. A null or
                        ' midnight opening means none is set, and fecha is left unchanged.
                        If Not IsDBNull(rs.Fields("lun_ap1").Value) AndAlso Format(DateTime.Parse(rs.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                           ' Without a usable tolerance, fecha is the plain opening time.
                           fecha = Format(DateTime.Parse(rs.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                           ' And does not short-circuit, but DBNull prints as an empty string, so
                           ' a null tolerance fails the second test without reaching
                           ' DateTime.Parse. An empty-string tolerance is skipped the same way.
                           If Not IsDBNull(rs.Fields("ret_ape_lun").Value) And rs.Fields("ret_ape_lun").Value.ToString <> "" Then
                              If Format(DateTime.Parse(rs.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                 ' The opening and tolerance strings are passed to SumarHoras, and
                                 ' its result, parsed and reduced to HH:mm:ss, becomes the
                                 ' effective opening the current time is tested against.
                                 fecha = Format(DateTime.Parse(SumarHoras(rs.Fields("lun_ap1").Value.ToString, rs.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                              End If
                           End If
                        End If
                        ' A null or 00:00:00 closing leaves fecha3 at the Date default. Because
                        ' that is the smallest Date, the fecha3 < fecha2 test below is then true
                        ' unless fecha2 is itself that minimum.
                        If Not IsDBNull(rs.Fields("lun_ci1").Value) AndAlso Format(DateTime.Parse(rs.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                           fecha3 = Format(DateTime.Parse(rs.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                        End If
                        ' OrElse and Or share one precedence level and run left to right, so a
                        ' null lun_ap1 only skips the midnight parse; the two Date comparisons
                        ' still run and cannot throw. Example with no tolerance: with lun_ap1
                        ' 08:00, lun_ci1 18:00 and the time now 07:50, all three tests are false
                        ' and nothing happens. At 08:20, 08:00 < 08:20 is true and the block is
                        ' entered.
                        If IsDBNull(rs.Fields("lun_ap1").Value) OrElse Format(DateTime.Parse(rs.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or fecha < fecha2 Or fecha3 < fecha2 Then

                           ' When shift 2 is active and shift 1's closing has passed, nothing is
                           ' returned here and shift 2 decides instead; with lun_ci1 18:00,
                           ' activo2 True and the time now 18:30, this path is taken. A null
                           ' activo2 prints as an empty string and never defers.
                           If rs.Fields("activo2").Value.ToString = "True" And fecha3 < fecha2 Then

                           Else
                              ' Exit Function inside the Try still runs the Finally block, which
                              ' closes the open recordset.
                              pasada_apert = True

                              Exit Function
                           End If
                        End If
                     Catch ex As Exception
                        ' The error is logged with the shift and day number and then swallowed;
                        ' the result stays False and shift 2 is still examined.
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_apert - activo 1 - dia 1 - " & cuenta_m8 & " num_part: " & num_part_m8)
                     End Try
                  End If
                  ' Tuesday repeats the Monday tests with the mar_ columns and the ret_ape_mar
                  ' tolerance.
                  If i = 2 Then
                     Try
                        If Not IsDBNull(rs.Fields("mar_ap1").Value) AndAlso Format(DateTime.Parse(rs.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                           fecha = Format(DateTime.Parse(rs.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                           If Not IsDBNull(rs.Fields("ret_ape_mar").Value) And rs.Fields("ret_ape_mar").Value.ToString <> "" Then
                              If Format(DateTime.Parse(rs.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                 ' As on Monday, mar_ap1 and ret_ape_mar are combined through
                                 ' SumarHoras only when the tolerance is neither null, empty nor
                                 ' 00:00:00.
                                 fecha = Format(DateTime.Parse(SumarHoras(rs.Fields("mar_ap1").Value.ToString, rs.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                              End If
                           End If
                        End If
                        ' A closing that DateTime.Parse rejects throws here, after fecha is
                        ' already set, and the Catch below logs it with day 2.
                        If Not IsDBNull(rs.Fields("mar_ci1").Value) AndAlso Format(DateTime.Parse(rs.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                           fecha3 = Format(DateTime.Parse(rs.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                        End If
                        ' Example: a null mar_ap1 with activo2 not True returns True at any hour,
                        ' since the IsDBNull test alone satisfies the condition.
                        If IsDBNull(rs.Fields("mar_ap1").Value) OrElse Format(DateTime.Parse(rs.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or fecha < fecha2 Or fecha3 < fecha2 Then

                           ' The deferral uses the fecha3 just computed for Tuesday. With mar_ci1
                           ' unset it keeps the Date default and the test is true, so an active
                           ' shift 2 takes over.
                           If rs.Fields("activo2").Value.ToString = "True" And fecha3 < fecha2 Then

                           Else
                              pasada_apert = True

                              Exit Function
                           End If
                        End If
                     Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_apert - activo 1 - dia 2 - " & cuenta_m8 & " num_part: " & num_part_m8)
                     End Try
                  End If
                  ' Wednesday uses the mie_ columns and ret_ape_mie, with the same steps as
                  ' Monday's block.
                  If i = 3 Then
                     Try
                        If Not IsDBNull(rs.Fields("mie_ap1").Value) AndAlso Format(DateTime.Parse(rs.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                           fecha = Format(DateTime.Parse(rs.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                           If Not IsDBNull(rs.Fields("ret_ape_mie").Value) And rs.Fields("ret_ape_mie").Value.ToString <> "" Then
                              If Format(DateTime.Parse(rs.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                 ' The SumarHoras result must itself be text that DateTime.Parse
                                 ' accepts; otherwise this block ends in the Catch with day 3.
                                 fecha = Format(DateTime.Parse(SumarHoras(rs.Fields("mie_ap1").Value.ToString, rs.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                              End If
                           End If
                        End If
                        If Not IsDBNull(rs.Fields("mie_ci1").Value) AndAlso Format(DateTime.Parse(rs.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                           fecha3 = Format(DateTime.Parse(rs.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                        End If
                        ' Example: mie_ap1 09:00 with no tolerance, mie_ci1 00:00:00 and activo2
                        ' not True. fecha3 keeps the Date default, so the closing test holds and
                        ' True is returned even before 09:00.
                        If IsDBNull(rs.Fields("mie_ap1").Value) OrElse Format(DateTime.Parse(rs.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or fecha < fecha2 Or fecha3 < fecha2 Then

                           If rs.Fields("activo2").Value.ToString = "True" And fecha3 < fecha2 Then

                           Else
                              pasada_apert = True

                              Exit Function
                           End If
                        End If
                     Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_apert - activo 1 - dia 3 - " & cuenta_m8 & " num_part: " & num_part_m8)
                     End Try
                  End If
                  ' Thursday uses the jue_ columns and the ret_ape_jue tolerance.
                  If i = 4 Then
                     Try
                        If Not IsDBNull(rs.Fields("jue_ap1").Value) AndAlso Format(DateTime.Parse(rs.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                           fecha = Format(DateTime.Parse(rs.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                           If Not IsDBNull(rs.Fields("ret_ape_jue").Value) And rs.Fields("ret_ape_jue").Value.ToString <> "" Then
                              If Format(DateTime.Parse(rs.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                 ' A tolerance of 00:00:00 never reaches SumarHoras, so fecha
                                 ' stays the plain jue_ap1 time.
                                 fecha = Format(DateTime.Parse(SumarHoras(rs.Fields("jue_ap1").Value.ToString, rs.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                              End If
                           End If
                        End If
                        If Not IsDBNull(rs.Fields("jue_ci1").Value) AndAlso Format(DateTime.Parse(rs.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                           fecha3 = Format(DateTime.Parse(rs.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                        End If
                        ' Example: jue_ap1 07:00, jue_ci1 15:00, now 16:00. The opening test 07:00
                        ' < 16:00 is already true, and only the deferral below decides whether
                        ' True is returned here.
                        If IsDBNull(rs.Fields("jue_ap1").Value) OrElse Format(DateTime.Parse(rs.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or fecha < fecha2 Or fecha3 < fecha2 Then

                           If rs.Fields("activo2").Value.ToString = "True" And fecha3 < fecha2 Then

                           Else
                              pasada_apert = True

                              Exit Function
                           End If
                        End If
                     Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_apert - activo 1 - dia 4 - " & cuenta_m8 & " num_part: " & num_part_m8)
                     End Try
                  End If
                  ' Friday uses the vie_ columns and the ret_ape_vie tolerance.
                  If i = 5 Then
                     Try
                        If Not IsDBNull(rs.Fields("vie_ap1").Value) AndAlso Format(DateTime.Parse(rs.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                           fecha = Format(DateTime.Parse(rs.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                           If Not IsDBNull(rs.Fields("ret_ape_vie").Value) And rs.Fields("ret_ape_vie").Value.ToString <> "" Then
                              If Format(DateTime.Parse(rs.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                 fecha = Format(DateTime.Parse(SumarHoras(rs.Fields("vie_ap1").Value.ToString, rs.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                              End If
                           End If
                        End If
                        If Not IsDBNull(rs.Fields("vie_ci1").Value) AndAlso Format(DateTime.Parse(rs.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                           fecha3 = Format(DateTime.Parse(rs.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                        End If
                        ' With vie_ap1 and vie_ci1 both unset, the IsDBNull or midnight test is
                        ' true on its own.
                        If IsDBNull(rs.Fields("vie_ap1").Value) OrElse Format(DateTime.Parse(rs.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or fecha < fecha2 Or fecha3 < fecha2 Then

                           If rs.Fields("activo2").Value.ToString = "True" And fecha3 < fecha2 Then

                           Else
                              pasada_apert = True

                              Exit Function
                           End If
                        End If
                     Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_apert - activo 1 - dia 5 - " & cuenta_m8 & " num_part: " & num_part_m8)
                     End Try
                  End If
                  ' Saturday uses the sab_ columns and the ret_ape_sab tolerance.
                  If i = 6 Then
                     Try
                        If Not IsDBNull(rs.Fields("sab_ap1").Value) AndAlso Format(DateTime.Parse(rs.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                           fecha = Format(DateTime.Parse(rs.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                           If Not IsDBNull(rs.Fields("ret_ape_sab").Value) And rs.Fields("ret_ape_sab").Value.ToString <> "" Then
                              If Format(DateTime.Parse(rs.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                 fecha = Format(DateTime.Parse(SumarHoras(rs.Fields("sab_ap1").Value.ToString, rs.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                              End If
                           End If
                        End If
                        If Not IsDBNull(rs.Fields("sab_ci1").Value) AndAlso Format(DateTime.Parse(rs.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                           fecha3 = Format(DateTime.Parse(rs.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                        End If
                        ' Example: sab_ap1 10:00, sab_ci1 14:00, now 09:30. All three tests are
                        ' false, so shift 1 returns nothing and shift 2 is checked.
                        If IsDBNull(rs.Fields("sab_ap1").Value) OrElse Format(DateTime.Parse(rs.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or fecha < fecha2 Or fecha3 < fecha2 Then

                           If rs.Fields("activo2").Value.ToString = "True" And fecha3 < fecha2 Then

                           Else
                              pasada_apert = True

                              Exit Function
                           End If
                        End If
                     Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_apert - activo 1 - dia 6 - " & cuenta_m8 & " num_part: " & num_part_m8)
                     End Try
                  End If
                  ' Sunday is 7 under the Monday-first numbering and uses the dom_ columns with
                  ' ret_ape_dom.
                  If i = 7 Then
                     Try
                        If Not IsDBNull(rs.Fields("dom_ap1").Value) AndAlso Format(DateTime.Parse(rs.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                           fecha = Format(DateTime.Parse(rs.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                           If Not IsDBNull(rs.Fields("ret_ape_dom").Value) And rs.Fields("ret_ape_dom").Value.ToString <> "" Then
                              If Format(DateTime.Parse(rs.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                 fecha = Format(DateTime.Parse(SumarHoras(rs.Fields("dom_ap1").Value.ToString, rs.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                              End If
                           End If
                        End If
                        If Not IsDBNull(rs.Fields("dom_ci1").Value) AndAlso Format(DateTime.Parse(rs.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                           fecha3 = Format(DateTime.Parse(rs.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                        End If
                        ' Same test as the other days: an unset dom_ap1, a passed effective
                        ' opening or a passed closing enters the block.
                        If IsDBNull(rs.Fields("dom_ap1").Value) OrElse Format(DateTime.Parse(rs.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or fecha < fecha2 Or fecha3 < fecha2 Then

                           If rs.Fields("activo2").Value.ToString = "True" And fecha3 < fecha2 Then

                           Else
                              pasada_apert = True

                              Exit Function
                           End If
                        End If
                     Catch ex As Exception
                        Err.Clear()
                        ' Each day logs under its own number, 1 for Monday through 7 for Sunday,
                        ' in the shift 1 messages.
                        errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_apert - activo 1 - dia 7 - " & cuenta_m8 & " num_part: " & num_part_m8)
                     End Try
                  End If
               End If
            End If
            ' Shift 2 is reached when shift 1 is inactive, when its tests were all false, when it
            ' deferred, or when its block threw. A null activo2 skips this part and the function
            ' returns False.
            If Not IsDBNull(rs.Fields("activo2").Value) Then
               If rs.Fields("activo2").Value.ToString = "True" Then
                  ' Shift 2 blocks run the same tests as shift 1 but have no deferral: any passing
                  ' test returns True.
                  If i = 1 Then
                     Try
                        ' A null opening is skipped here just as in shift 1. Shift 2
                        ' reuses the day's tolerance column from shift 1; there is no separate
                        ' shift 2 tolerance.
                        If Not IsDBNull(rs.Fields("lun_ap2").Value) AndAlso Format(DateTime.Parse(rs.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                           ' As in shift 1, fecha is the plain opening unless the tolerance step
                           ' below replaces it.
                           fecha = Format(DateTime.Parse(rs.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                           If Not IsDBNull(rs.Fields("ret_ape_lun").Value) And rs.Fields("ret_ape_lun").Value.ToString <> "" Then
                              If Format(DateTime.Parse(rs.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                 fecha = Format(DateTime.Parse(SumarHoras(rs.Fields("lun_ap2").Value.ToString, rs.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                              End If
                           End If
                        End If
                        ' If lun_ci2 is null or 00:00:00, fecha3 still holds the lun_ci1 value
                        ' from shift 1 when that was set, so shift 1's closing is compared again
                        ' here.
                        If Not IsDBNull(rs.Fields("lun_ci2").Value) AndAlso Format(DateTime.Parse(rs.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                           fecha3 = Format(DateTime.Parse(rs.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                        End If
                        ' Example: with lun_ap2 15:00, lun_ci2 20:00 and the time now 16:00, 15:00
                        ' < 16:00 is true and True is returned. At 14:00, both tests are false and
                        ' the function ends with False.
                        If IsDBNull(rs.Fields("lun_ap2").Value) OrElse Format(DateTime.Parse(rs.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or fecha < fecha2 Or fecha3 < fecha2 Then
                           pasada_apert = True
                           Exit Function
                        End If
                     Catch ex As Exception
                        Err.Clear()
                        ' The activo 2 tag in the message separates shift 2 failures from shift 1
                        ' failures for the same day.
                        errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_apert - activo 2 - dia 1 - " & cuenta_m8 & " num_part: " & num_part_m8)
                     End Try
                  End If
                  ' Tuesday's shift 2 uses mar_ap2 and mar_ci2 with the shift 1 tolerance column.
                  If i = 2 Then
                     Try
                        If Not IsDBNull(rs.Fields("mar_ap2").Value) AndAlso Format(DateTime.Parse(rs.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                           fecha = Format(DateTime.Parse(rs.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                           If Not IsDBNull(rs.Fields("ret_ape_mar").Value) And rs.Fields("ret_ape_mar").Value.ToString <> "" Then
                              If Format(DateTime.Parse(rs.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                 fecha = Format(DateTime.Parse(SumarHoras(rs.Fields("mar_ap2").Value.ToString, rs.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                              End If
                           End If
                        End If
                        If Not IsDBNull(rs.Fields("mar_ci2").Value) AndAlso Format(DateTime.Parse(rs.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                           fecha3 = Format(DateTime.Parse(rs.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                        End If
                        ' Example: a mar_ap2 of 00:00:00 satisfies the midnight test, so True is
                        ' returned whatever the time.
                        If IsDBNull(rs.Fields("mar_ap2").Value) OrElse Format(DateTime.Parse(rs.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or fecha < fecha2 Or fecha3 < fecha2 Then
                           pasada_apert = True
                           Exit Function
                        End If
                     Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_apert - activo 2 - dia 2 - " & cuenta_m8 & " num_part: " & num_part_m8)
                     End Try
                  End If
                  ' Wednesday's shift 2 uses mie_ap2 and mie_ci2.
                  If i = 3 Then
                     Try
                        If Not IsDBNull(rs.Fields("mie_ap2").Value) AndAlso Format(DateTime.Parse(rs.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                           fecha = Format(DateTime.Parse(rs.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                           If Not IsDBNull(rs.Fields("ret_ape_mie").Value) And rs.Fields("ret_ape_mie").Value.ToString <> "" Then
                              If Format(DateTime.Parse(rs.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                 fecha = Format(DateTime.Parse(SumarHoras(rs.Fields("mie_ap2").Value.ToString, rs.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                              End If
                           End If
                        End If
                        If Not IsDBNull(rs.Fields("mie_ci2").Value) AndAlso Format(DateTime.Parse(rs.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                           fecha3 = Format(DateTime.Parse(rs.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                        End If
                        ' A mie_ci2 earlier than now returns True even when the effective opening
                        ' is still ahead.
                        If IsDBNull(rs.Fields("mie_ap2").Value) OrElse Format(DateTime.Parse(rs.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or fecha < fecha2 Or fecha3 < fecha2 Then
                           pasada_apert = True
                           Exit Function
                        End If
                     Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_apert - activo 2 - dia 3 - " & cuenta_m8 & " num_part: " & num_part_m8)
                     End Try
                  End If
                  ' Thursday's shift 2 uses jue_ap2 and jue_ci2.
                  If i = 4 Then

                     Try
                        If Not IsDBNull(rs.Fields("jue_ap2").Value) AndAlso Format(DateTime.Parse(rs.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                           fecha = Format(DateTime.Parse(rs.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                           If Not IsDBNull(rs.Fields("ret_ape_jue").Value) And rs.Fields("ret_ape_jue").Value.ToString <> "" Then
                              If Format(DateTime.Parse(rs.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                 fecha = Format(DateTime.Parse(SumarHoras(rs.Fields("jue_ap2").Value.ToString, rs.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                              End If
                           End If
                        End If
                        If Not IsDBNull(rs.Fields("jue_ci2").Value) AndAlso Format(DateTime.Parse(rs.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                           fecha3 = Format(DateTime.Parse(rs.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                        End If
                        ' When shift 1 ran with a jue_ci1 set and jue_ci2 is unset, the jue_ci1
                        ' value is what is tested as the closing here.
                        If IsDBNull(rs.Fields("jue_ap2").Value) OrElse Format(DateTime.Parse(rs.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or fecha < fecha2 Or fecha3 < fecha2 Then
                           pasada_apert = True
                           Exit Function
                        End If
                     Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_apert - activo 2 - dia 4 - " & cuenta_m8 & " num_part: " & num_part_m8)
                     End Try
                  End If
                  ' Friday's shift 2 uses vie_ap2 and vie_ci2.
                  If i = 5 Then
                     Try
                        If Not IsDBNull(rs.Fields("vie_ap2").Value) AndAlso Format(DateTime.Parse(rs.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                           fecha = Format(DateTime.Parse(rs.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                           If Not IsDBNull(rs.Fields("ret_ape_vie").Value) And rs.Fields("ret_ape_vie").Value.ToString <> "" Then
                              If Format(DateTime.Parse(rs.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                 fecha = Format(DateTime.Parse(SumarHoras(rs.Fields("vie_ap2").Value.ToString, rs.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                              End If
                           End If
                        End If
                        If Not IsDBNull(rs.Fields("vie_ci2").Value) AndAlso Format(DateTime.Parse(rs.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                           fecha3 = Format(DateTime.Parse(rs.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                        End If
                        ' Any of the three tests returns True at once; the remaining weekday
                        ' blocks are never reached.
                        If IsDBNull(rs.Fields("vie_ap2").Value) OrElse Format(DateTime.Parse(rs.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or fecha < fecha2 Or fecha3 < fecha2 Then
                           pasada_apert = True
                           Exit Function
                        End If
                     Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_apert - activo 2 - dia 5 - " & cuenta_m8 & " num_part: " & num_part_m8)
                     End Try
                  End If
                  ' Saturday's shift 2 uses sab_ap2 and sab_ci2.
                  If i = 6 Then
                     Try
                        If Not IsDBNull(rs.Fields("sab_ap2").Value) AndAlso Format(DateTime.Parse(rs.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                           fecha = Format(DateTime.Parse(rs.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                           If Not IsDBNull(rs.Fields("ret_ape_sab").Value) And rs.Fields("ret_ape_sab").Value.ToString <> "" Then
                              If Format(DateTime.Parse(rs.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                 fecha = Format(DateTime.Parse(SumarHoras(rs.Fields("sab_ap2").Value.ToString, rs.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                              End If
                           End If
                        End If
                        If Not IsDBNull(rs.Fields("sab_ci2").Value) AndAlso Format(DateTime.Parse(rs.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                           fecha3 = Format(DateTime.Parse(rs.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                        End If
                        ' Example: sab_ap2 13:00, sab_ci2 17:00, now 12:00. Nothing is returned
                        ' and the function ends with False.
                        If IsDBNull(rs.Fields("sab_ap2").Value) OrElse Format(DateTime.Parse(rs.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or fecha < fecha2 Or fecha3 < fecha2 Then
                           pasada_apert = True
                           Exit Function
                        End If
                     Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_apert - activo 2 - dia 6 - " & cuenta_m8 & " num_part: " & num_part_m8)
                     End Try
                  End If
                  ' Sunday's shift 2 uses dom_ap2 and dom_ci2.
                  If i = 7 Then
                     Try
                        If Not IsDBNull(rs.Fields("dom_ap2").Value) AndAlso Format(DateTime.Parse(rs.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                           fecha = Format(DateTime.Parse(rs.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                           If Not IsDBNull(rs.Fields("ret_ape_dom").Value) And rs.Fields("ret_ape_dom").Value.ToString <> "" Then
                              If Format(DateTime.Parse(rs.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                 fecha = Format(DateTime.Parse(SumarHoras(rs.Fields("dom_ap2").Value.ToString, rs.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                              End If
                           End If
                        End If
                        If Not IsDBNull(rs.Fields("dom_ci2").Value) AndAlso Format(DateTime.Parse(rs.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                           fecha3 = Format(DateTime.Parse(rs.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                        End If
                        ' This is the last test; if it is false, the function ends with False.
                        If IsDBNull(rs.Fields("dom_ap2").Value) OrElse Format(DateTime.Parse(rs.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or fecha < fecha2 Or fecha3 < fecha2 Then
                           pasada_apert = True
                           Exit Function
                        End If
                     Catch ex As Exception
                        Err.Clear()
                        ' An error here is logged and swallowed, and the function still ends with
                        ' False.
                        errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_apert - activo 2 - dia 7 - " & cuenta_m8 & " num_part: " & num_part_m8)
                     End Try
                  End If
               End If
            End If
         End If
         ' Reached when no branch returned True. Closing here sets State to 0, so the Finally
         ' check does not close the recordset again.
         rs.Close()
         pasada_apert = False
      Catch ex As Exception
         ' Errors outside the weekday blocks land here, such as a failed Open or a missing activo1
         ' or activo2 column; the result stays False.
         Err.Clear()
         If Not rs Is Nothing Then
            If rs.State > 0 Then
               ' The filter is cleared before the still-open recordset is closed.
               rs.Filter = ""
               rs.Close()
            End If
            ' Setting rs to Nothing makes the Finally check skip it.
            rs = Nothing
         End If
         errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_apert")
      Finally
         ' This handles the Exit Function paths, where the recordset is still open. After the
         ' normal close or the Catch cleanup, the State or Nothing check skips it.
         If Not rs Is Nothing AndAlso rs.State > 0 Then rs.Close()
      End Try
   End Function

End Module
