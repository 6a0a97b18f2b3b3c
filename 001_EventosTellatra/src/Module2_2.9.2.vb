' Decides, for one account and partition, whether the current local time has already passed the
' opening or closing of an enabled shift in today's row of the horario table, and returns the
' answer as a Boolean. pasada_apert reads one row through a parameterized ADODB command on dbs. It
' then picks the column set for today's weekday. It tests a first shift (activo1 with the _ap1 and
' _ci1 times) and then a second shift (activo2 with the _ap2 and _ci2 times); a day's ret_ape_
' delay passed through SumarHoras can replace that day's opening. Labels and GoTo route control,
' so a first-shift hit either returns True or hands over to the second-shift check. A parse error
' inside a day block is logged through errors_log and control moves on, while any other error is
' logged and the function returns False.
Partial Module Module2_2
    ''' <summary>
    ''' Returns True when an enabled shift has no usable opening, or when the current time is past
    ''' its opening (after any delay) or past its closing. Returns False when no row matches, when
    ''' neither flag is the text True, when the time is before both the opening and the closing, or
    ''' when the query fails. The recordset is closed before the function returns.
    ''' </summary>
    Private Function pasada_apert(ByVal cuenta_m2 As String, ByVal num_part_m2 As String) As Boolean
        '
        ' Función que verifica si un usuario tiene activado el checador de acceso por pasada A,
        ' obteniendo el horario con su configuración de pasada de entrada y salida
        '
        Dim lista_user As New ADODB.Recordset
        ' The result starts as False and is set to True only just before a jump to
        ' saleConPasada_apert, so every other route returns False.
        pasada_apert = False
        ' horaentrada and horasalida are not reset between the first-shift and second-shift
        ' blocks, so a time that a block leaves unset keeps its earlier value. Before any
        ' assignment a variable holds the default Date, midnight, which is earlier than unHora at
        ' every moment except exactly 00:00:00.
        Dim horaentrada As Date
        Dim horasalida As Date
        Dim unHora As Date
        Dim diadehoy As Integer

        Try
            ' Weekday with Monday as the first day gives 1 for Monday through 7 for Sunday. Each
            ' value selects one day block per shift, so day 1 reads the lun_ columns and day 7
            ' reads the dom_ columns.
            diadehoy = Weekday(Now, FirstDayOfWeek.Monday)
            ' Now is converted to UTC and back, cut to its "HH:mm:ss" text and turned back into a
            ' Date. The schedule times below are built the same way, so every comparison works on
            ' time of day only.
            unHora = Format(CDate(Now.ToUniversalTime.ToLocalTime), "HH:mm:ss")
            'Se guarda la información del horario de la cuenta y partición en la variable lista_user
            Dim cmd As New ADODB.Command
            ' The command runs on the connection held in dbs, which must be open. If the query
            ' cannot run, the exception goes to the outer Catch and the function returns False.
            cmd.ActiveConnection = dbs
            ' Both values are bound to the positional ? placeholders in the order they are
            ' appended below, so the Append order must stay cuenta_mst first and num_part second.
            cmd.CommandText = "select * from horario where cuenta_mst = ? and num_part = ?"
            ' Concatenating "" turns a Nothing argument into an empty string, and the size is the
            ' text length plus one. An empty or Nothing value therefore still gets a parameter of
            ' size 1.
            cmd.Parameters.Append(cmd.CreateParameter("cuenta_mst", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Len(cuenta_m2) + 1, cuenta_m2 & ""))
            cmd.Parameters.Append(cmd.CreateParameter("num_part", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Len(num_part_m2) + 1, num_part_m2 & ""))
            ' Only the first matching row is ever read.
            lista_user.Open(cmd, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            'en caso de que lista_user no tenga información a mostrar, no se hará ningún bloque y se sale el procedimiento
            If lista_user.EOF = False Then
                ' A null activo1 skips the whole first-shift section, and control drops to
                ' siguienteRegistro01 for the second shift.
                If IsDBNull(lista_user.Fields("activo1").Value) = False Then
                    ' The flag is compared as text, so only a value whose string form is exactly
                    ' True, as a Boolean field produces, enables the first shift. A numeric 1 does
                    ' not match.
                    If lista_user.Fields("activo1").Value.ToString = "True" Then
                        ' Monday block. It reads lun_ap1, lun_ci1 and the delay ret_ape_lun, and
                        ' logs any failure as dia 1.
                        If diadehoy = 1 Then
                            ' Each day block has its own Try, so a stored value that Date.Parse
                            ' cannot read is logged and control moves on to the second-shift check
                            ' instead of leaving the function.
                            Try
                                ' AndAlso keeps a null lun_ap1 away from Date.Parse. A null or
                                ' stored midnight opening is treated as "no opening set".
                                If IsDBNull(lista_user.Fields("lun_ap1").Value) = False AndAlso Format(Date.Parse(lista_user.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' An opening is stored only when it is non-null and not
                                    ' 00:00:00. A stored midnight is treated the same as a missing
                                    ' opening.
                                    horaentrada = Format(Date.Parse(lista_user.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                    ' The plain And evaluates both tests even for a null delay;
                                    ' this works because the ToString of a DBNull value is an
                                    ' empty string. AndAlso then keeps empty text away from
                                    ' Date.Parse, and a delay of 00:00:00 leaves the opening
                                    ' unchanged.
                                    If IsDBNull(lista_user.Fields("ret_ape_lun").Value) = False And lista_user.Fields("ret_ape_lun").Value.ToString <> "" AndAlso Format(Date.Parse(lista_user.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' The opening is replaced by SumarHoras of the opening
                                        ' text and the delay text, parsed and cut back to
                                        ' "HH:mm:ss". SumarHoras must return text that Date.Parse
                                        ' accepts, otherwise this block's Catch runs.
                                        horaentrada = Format(Date.Parse(SumarHoras(lista_user.Fields("lun_ap1").Value.ToString, lista_user.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                ' The closing is read separately from the opening. When it is null
                                ' or 00:00:00, horasalida keeps the default midnight, so
                                ' horasalida < unHora holds for almost the whole day. Example: no
                                ' closing, opening 09:00:00, now 08:00:00; the test below is still
                                ' true because 00:00:00 < 08:00:00.
                                If IsDBNull(lista_user.Fields("lun_ci1").Value) = False AndAlso Format(Date.Parse(lista_user.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    horasalida = Format(Date.Parse(lista_user.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' This is true when no usable opening is set, when now is after
                                ' the opening plus delay, or when now is after the closing.
                                ' Example: opening 09:00:00, delay giving 09:15:00, closing
                                ' 18:00:00. At 10:00:00 the test is true; at 08:30:00 it is false
                                ' and the second shift is checked. OrElse skips the parse for a
                                ' null lun_ap1, which counts as no usable opening.
                                If IsDBNull(lista_user.Fields("lun_ap1").Value) = True OrElse Format(Date.Parse(lista_user.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or horaentrada < unHora Or horasalida < unHora Then
                                    ' When the second shift is enabled, a passed first-shift
                                    ' closing does not return True here; control jumps to the
                                    ' second-shift check instead. Example: closing 14:00:00, now
                                    ' 15:00:00, activo2 True, so the jump is taken. With now
                                    ' 10:00:00 and opening 09:00:00, only the opening has passed,
                                    ' so True is returned even though activo2 is True.
                                    If lista_user.Fields("activo2").Value.ToString = "True" Then
                                        If horasalida < unHora Then
                                            GoTo siguienteRegistro01
                                        End If
                                    End If
                                    ' This route leaves the recordset open; the code at
                                    ' saleConPasada_apert closes it.
                                    pasada_apert = True
                                    GoTo saleConPasada_apert
                                End If
                            Catch ex As Exception
                                ' Err.Clear resets the Err object alongside the structured Catch.
                                ' The log text names the shift number and the day number together
                                ' with the account and the partition.
                                Err.Clear()
                                ' After logging, control continues to siguienteRegistro01, with
                                ' horaentrada and horasalida holding whatever values this block
                                ' had set before the failure.
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 1 - dia 1 - " & cuenta_m2 & " num_part: " & num_part_m2)
                            End Try
                        End If
                        ' Tuesday block. It follows the same steps as Monday using mar_ap1,
                        ' mar_ci1 and ret_ape_mar, and logs failures as dia 2.
                        If diadehoy = 2 Then
                            Try
                                If IsDBNull(lista_user.Fields("mar_ap1").Value) = False AndAlso Format(Date.Parse(lista_user.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    horaentrada = Format(Date.Parse(lista_user.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(lista_user.Fields("ret_ape_mar").Value) = False And lista_user.Fields("ret_ape_mar").Value.ToString <> "" AndAlso Format(Date.Parse(lista_user.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        horaentrada = Format(Date.Parse(SumarHoras(lista_user.Fields("mar_ap1").Value.ToString, lista_user.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(lista_user.Fields("mar_ci1").Value) = False AndAlso Format(Date.Parse(lista_user.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    horasalida = Format(Date.Parse(lista_user.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Same test as Monday.
                                If IsDBNull(lista_user.Fields("mar_ap1").Value) = True OrElse Format(Date.Parse(lista_user.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or horaentrada < unHora Or horasalida < unHora Then
                                    ' As on Monday, a passed closing with activo2 True hands over
                                    ' to the second shift instead of returning.
                                    If lista_user.Fields("activo2").Value.ToString = "True" Then
                                        If horasalida < unHora Then
                                            GoTo siguienteRegistro01
                                        End If
                                    End If
                                    pasada_apert = True
                                    GoTo saleConPasada_apert
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 1 - dia 2 - " & cuenta_m2 & " num_part: " & num_part_m2)
                            End Try
                        End If

                        ' Wednesday block. It uses mie_ap1, mie_ci1 and ret_ape_mie, and logs
                        ' failures as dia 3.
                        If diadehoy = 3 Then
                            Try
                                If IsDBNull(lista_user.Fields("mie_ap1").Value) = False AndAlso Format(Date.Parse(lista_user.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    horaentrada = Format(Date.Parse(lista_user.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(lista_user.Fields("ret_ape_mie").Value) = False And lista_user.Fields("ret_ape_mie").Value.ToString <> "" AndAlso Format(Date.Parse(lista_user.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        horaentrada = Format(Date.Parse(SumarHoras(lista_user.Fields("mie_ap1").Value.ToString, lista_user.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(lista_user.Fields("mie_ci1").Value) = False AndAlso Format(Date.Parse(lista_user.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    horasalida = Format(Date.Parse(lista_user.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example of a miss: opening 07:00:00, closing 15:00:00, now
                                ' 06:45:00. Both comparisons are false, so nothing is returned
                                ' here and control falls through to the second-shift check.
                                If IsDBNull(lista_user.Fields("mie_ap1").Value) = True OrElse Format(Date.Parse(lista_user.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or horaentrada < unHora Or horasalida < unHora Then
                                    If lista_user.Fields("activo2").Value.ToString = "True" Then
                                        If horasalida < unHora Then
                                            GoTo siguienteRegistro01
                                        End If
                                    End If
                                    pasada_apert = True
                                    GoTo saleConPasada_apert
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 1 - dia 3 - " & cuenta_m2 & " num_part: " & num_part_m2)
                            End Try
                        End If

                        ' Thursday block. It uses jue_ap1, jue_ci1 and ret_ape_jue, and logs
                        ' failures as dia 4.
                        If diadehoy = 4 Then
                            Try
                                If IsDBNull(lista_user.Fields("jue_ap1").Value) = False AndAlso Format(Date.Parse(lista_user.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    horaentrada = Format(Date.Parse(lista_user.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(lista_user.Fields("ret_ape_jue").Value) = False And lista_user.Fields("ret_ape_jue").Value.ToString <> "" AndAlso Format(Date.Parse(lista_user.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        horaentrada = Format(Date.Parse(SumarHoras(lista_user.Fields("jue_ap1").Value.ToString, lista_user.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(lista_user.Fields("jue_ci1").Value) = False AndAlso Format(Date.Parse(lista_user.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    horasalida = Format(Date.Parse(lista_user.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Only the first operand is short-circuited. The Or operands after
                                ' it are always evaluated, and they rely on the two steps above
                                ' having already set horaentrada and horasalida.
                                If IsDBNull(lista_user.Fields("jue_ap1").Value) = True OrElse Format(Date.Parse(lista_user.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or horaentrada < unHora Or horasalida < unHora Then
                                    If lista_user.Fields("activo2").Value.ToString = "True" Then
                                        If horasalida < unHora Then
                                            GoTo siguienteRegistro01
                                        End If
                                    End If
                                    pasada_apert = True
                                    GoTo saleConPasada_apert
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 1 - dia 4 - " & cuenta_m2 & " num_part: " & num_part_m2)
                            End Try
                        End If

                        ' Friday block. It uses vie_ap1, vie_ci1 and ret_ape_vie, and logs
                        ' failures as dia 5.
                        If diadehoy = 5 Then
                            Try
                                If IsDBNull(lista_user.Fields("vie_ap1").Value) = False AndAlso Format(Date.Parse(lista_user.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    horaentrada = Format(Date.Parse(lista_user.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(lista_user.Fields("ret_ape_vie").Value) = False And lista_user.Fields("ret_ape_vie").Value.ToString <> "" AndAlso Format(Date.Parse(lista_user.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        horaentrada = Format(Date.Parse(SumarHoras(lista_user.Fields("vie_ap1").Value.ToString, lista_user.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(lista_user.Fields("vie_ci1").Value) = False AndAlso Format(Date.Parse(lista_user.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    horasalida = Format(Date.Parse(lista_user.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' The comparisons are strict, so at exactly the opening time (for
                                ' example, now equal to 08:00:00) horaentrada < unHora is false,
                                ' and that second still counts as before the opening.
                                If IsDBNull(lista_user.Fields("vie_ap1").Value) = True OrElse Format(Date.Parse(lista_user.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or horaentrada < unHora Or horasalida < unHora Then
                                    If lista_user.Fields("activo2").Value.ToString = "True" Then
                                        If horasalida < unHora Then
                                            GoTo siguienteRegistro01
                                        End If
                                    End If
                                    pasada_apert = True
                                    GoTo saleConPasada_apert
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 1 - dia 5 - " & cuenta_m2 & " num_part: " & num_part_m2)
                            End Try
                        End If
                        ' Saturday block. It uses sab_ap1, sab_ci1 and ret_ape_sab, and logs
                        ' failures as dia 6.
                        If diadehoy = 6 Then
                            Try
                                If IsDBNull(lista_user.Fields("sab_ap1").Value) = False AndAlso Format(Date.Parse(lista_user.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    horaentrada = Format(Date.Parse(lista_user.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(lista_user.Fields("ret_ape_sab").Value) = False And lista_user.Fields("ret_ape_sab").Value.ToString <> "" AndAlso Format(Date.Parse(lista_user.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        horaentrada = Format(Date.Parse(SumarHoras(lista_user.Fields("sab_ap1").Value.ToString, lista_user.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(lista_user.Fields("sab_ci1").Value) = False AndAlso Format(Date.Parse(lista_user.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    horasalida = Format(Date.Parse(lista_user.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(lista_user.Fields("sab_ap1").Value) = True OrElse Format(Date.Parse(lista_user.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or horaentrada < unHora Or horasalida < unHora Then
                                    If lista_user.Fields("activo2").Value.ToString = "True" Then
                                        If horasalida < unHora Then
                                            GoTo siguienteRegistro01
                                        End If
                                    End If
                                    pasada_apert = True
                                    GoTo saleConPasada_apert
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 1 - dia 6 - " & cuenta_m2 & " num_part: " & num_part_m2)
                            End Try
                        End If
                        ' Sunday block. It uses dom_ap1, dom_ci1 and ret_ape_dom. Weekday yields
                        ' only 1 to 7, so exactly one of these seven blocks runs whenever activo1
                        ' is True.
                        If diadehoy = 7 Then
                            Try
                                If IsDBNull(lista_user.Fields("dom_ap1").Value) = False AndAlso Format(Date.Parse(lista_user.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    horaentrada = Format(Date.Parse(lista_user.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(lista_user.Fields("ret_ape_dom").Value) = False And lista_user.Fields("ret_ape_dom").Value.ToString <> "" AndAlso Format(Date.Parse(lista_user.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        horaentrada = Format(Date.Parse(SumarHoras(lista_user.Fields("dom_ap1").Value.ToString, lista_user.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(lista_user.Fields("dom_ci1").Value) = False AndAlso Format(Date.Parse(lista_user.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    horasalida = Format(Date.Parse(lista_user.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(lista_user.Fields("dom_ap1").Value) = True OrElse Format(Date.Parse(lista_user.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or horaentrada < unHora Or horasalida < unHora Then
                                    If lista_user.Fields("activo2").Value.ToString = "True" Then
                                        If horasalida < unHora Then
                                            GoTo siguienteRegistro01
                                        End If
                                    End If
                                    pasada_apert = True
                                    GoTo saleConPasada_apert
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 1 - dia 7 - " & cuenta_m2 & " num_part: " & num_part_m2)
                            End Try
                        End If
                    End If
                End If
' Control reaches this label by fall-through when activo1 is null or not True, when today's
' first-shift test was false, or after a logged first-shift error. It is also reached by a jump
' when the second shift is enabled and the first closing has passed.
siguienteRegistro01:
                ' A null activo2 skips the second shift, and the function then closes the
                ' recordset and returns False.
                If IsDBNull(lista_user.Fields("activo2").Value) = False Then
                    If lista_user.Fields("activo2").Value.ToString = "True" Then
                        If diadehoy = 1 Then
                            Try
                                ' The second shift uses its own _ap2 and _ci2 times but the same
                                ' ret_ape_ delay column as that day's first shift.
                                If IsDBNull(lista_user.Fields("lun_ap2").Value) = False AndAlso Format(Date.Parse(lista_user.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' If lun_ap2 is unset, horaentrada keeps the value from the
                                    ' first-shift block. The test below is true anyway in that
                                    ' case, because a missing opening counts as a hit.
                                    horaentrada = Format(Date.Parse(lista_user.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(lista_user.Fields("ret_ape_lun").Value) = False And lista_user.Fields("ret_ape_lun").Value.ToString <> "" AndAlso Format(Date.Parse(lista_user.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        horaentrada = Format(Date.Parse(SumarHoras(lista_user.Fields("lun_ap2").Value.ToString, lista_user.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                ' If lun_ci2 is unset, horasalida keeps the first shift's closing
                                ' or the default midnight, and the closing comparison below uses
                                ' that older value.
                                If IsDBNull(lista_user.Fields("lun_ci2").Value) = False AndAlso Format(Date.Parse(lista_user.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    horasalida = Format(Date.Parse(lista_user.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' There is no further hand-over here, so a hit returns True at
                                ' once. Example: second shift 16:00:00 to 22:00:00 and now
                                ' 17:00:00, so 16:00:00 < 17:00:00 and the result is True. With
                                ' now 15:30:00, both comparisons are false and the function ends
                                ' with False.
                                If IsDBNull(lista_user.Fields("lun_ap2").Value) = True OrElse Format(Date.Parse(lista_user.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or horaentrada < unHora Or horasalida < unHora Then
                                    pasada_apert = True
                                    GoTo saleConPasada_apert
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' Errors are tagged activo 2, and after logging the function goes
                                ' on to close the recordset and return False.
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 2 - dia 1 - " & cuenta_m2 & " num_part: " & num_part_m2)
                            End Try
                        End If

                        ' Tuesday second shift. It uses mar_ap2, mar_ci2 and ret_ape_mar, and logs
                        ' failures as dia 2.
                        If diadehoy = 2 Then
                            Try
                                If IsDBNull(lista_user.Fields("mar_ap2").Value) = False AndAlso Format(Date.Parse(lista_user.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    horaentrada = Format(Date.Parse(lista_user.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(lista_user.Fields("ret_ape_mar").Value) = False And lista_user.Fields("ret_ape_mar").Value.ToString <> "" AndAlso Format(Date.Parse(lista_user.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        horaentrada = Format(Date.Parse(SumarHoras(lista_user.Fields("mar_ap2").Value.ToString, lista_user.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(lista_user.Fields("mar_ci2").Value) = False AndAlso Format(Date.Parse(lista_user.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    horasalida = Format(Date.Parse(lista_user.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(lista_user.Fields("mar_ap2").Value) = True OrElse Format(Date.Parse(lista_user.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or horaentrada < unHora Or horasalida < unHora Then
                                    pasada_apert = True
                                    GoTo saleConPasada_apert
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 2 - dia 2 - " & cuenta_m2 & " num_part: " & num_part_m2)
                            End Try
                        End If

                        ' Wednesday second shift. It uses mie_ap2, mie_ci2 and ret_ape_mie, and
                        ' logs failures as dia 3.
                        If diadehoy = 3 Then
                            Try
                                If IsDBNull(lista_user.Fields("mie_ap2").Value) = False AndAlso Format(Date.Parse(lista_user.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    horaentrada = Format(Date.Parse(lista_user.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(lista_user.Fields("ret_ape_mie").Value) = False And lista_user.Fields("ret_ape_mie").Value.ToString <> "" AndAlso Format(Date.Parse(lista_user.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        horaentrada = Format(Date.Parse(SumarHoras(lista_user.Fields("mie_ap2").Value.ToString, lista_user.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(lista_user.Fields("mie_ci2").Value) = False AndAlso Format(Date.Parse(lista_user.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    horasalida = Format(Date.Parse(lista_user.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(lista_user.Fields("mie_ap2").Value) = True OrElse Format(Date.Parse(lista_user.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or horaentrada < unHora Or horasalida < unHora Then
                                    pasada_apert = True
                                    GoTo saleConPasada_apert
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 2 - dia 3 - " & cuenta_m2 & " num_part: " & num_part_m2)
                            End Try
                        End If
                        ' Thursday second shift. It uses jue_ap2, jue_ci2 and ret_ape_jue, and
                        ' logs failures as dia 4.
                        If diadehoy = 4 Then
                            Try
                                If IsDBNull(lista_user.Fields("jue_ap2").Value) = False AndAlso Format(Date.Parse(lista_user.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    horaentrada = Format(Date.Parse(lista_user.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(lista_user.Fields("ret_ape_jue").Value) = False And lista_user.Fields("ret_ape_jue").Value.ToString <> "" AndAlso Format(Date.Parse(lista_user.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        horaentrada = Format(Date.Parse(SumarHoras(lista_user.Fields("jue_ap2").Value.ToString, lista_user.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(lista_user.Fields("jue_ci2").Value) = False AndAlso Format(Date.Parse(lista_user.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    horasalida = Format(Date.Parse(lista_user.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(lista_user.Fields("jue_ap2").Value) = True OrElse Format(Date.Parse(lista_user.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or horaentrada < unHora Or horasalida < unHora Then
                                    pasada_apert = True
                                    GoTo saleConPasada_apert
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 2 - dia 4 - " & cuenta_m2 & " num_part: " & num_part_m2)
                            End Try
                        End If

                        ' Friday second shift. It uses vie_ap2, vie_ci2 and ret_ape_vie, and logs
                        ' failures as dia 5.
                        If diadehoy = 5 Then
                            Try
                                If IsDBNull(lista_user.Fields("vie_ap2").Value) = False AndAlso Format(Date.Parse(lista_user.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    horaentrada = Format(Date.Parse(lista_user.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(lista_user.Fields("ret_ape_vie").Value) = False And lista_user.Fields("ret_ape_vie").Value.ToString <> "" AndAlso Format(Date.Parse(lista_user.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        horaentrada = Format(Date.Parse(SumarHoras(lista_user.Fields("vie_ap2").Value.ToString, lista_user.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(lista_user.Fields("vie_ci2").Value) = False AndAlso Format(Date.Parse(lista_user.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    horasalida = Format(Date.Parse(lista_user.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(lista_user.Fields("vie_ap2").Value) = True OrElse Format(Date.Parse(lista_user.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or horaentrada < unHora Or horasalida < unHora Then
                                    pasada_apert = True
                                    GoTo saleConPasada_apert
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 2 - dia 5 - " & cuenta_m2 & " num_part: " & num_part_m2)
                            End Try
                        End If
                        ' Saturday second shift. It uses sab_ap2, sab_ci2 and ret_ape_sab, and
                        ' logs failures as dia 6.
                        If diadehoy = 6 Then
                            Try
                                If IsDBNull(lista_user.Fields("sab_ap2").Value) = False AndAlso Format(Date.Parse(lista_user.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    horaentrada = Format(Date.Parse(lista_user.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(lista_user.Fields("ret_ape_sab").Value) = False And lista_user.Fields("ret_ape_sab").Value.ToString <> "" AndAlso Format(Date.Parse(lista_user.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        horaentrada = Format(Date.Parse(SumarHoras(lista_user.Fields("sab_ap2").Value.ToString, lista_user.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(lista_user.Fields("sab_ci2").Value) = False AndAlso Format(Date.Parse(lista_user.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    horasalida = Format(Date.Parse(lista_user.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(lista_user.Fields("sab_ap2").Value) = True OrElse Format(Date.Parse(lista_user.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or horaentrada < unHora Or horasalida < unHora Then
                                    pasada_apert = True
                                    GoTo saleConPasada_apert
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 2 - dia 6 - " & cuenta_m2 & " num_part: " & num_part_m2)
                            End Try
                        End If
                        ' Sunday second shift. It uses dom_ap2, dom_ci2 and ret_ape_dom, and logs
                        ' failures as dia 7.
                        If diadehoy = 7 Then
                            Try
                                If IsDBNull(lista_user.Fields("dom_ap2").Value) = False AndAlso Format(Date.Parse(lista_user.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    horaentrada = Format(Date.Parse(lista_user.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(lista_user.Fields("ret_ape_dom").Value) = False And lista_user.Fields("ret_ape_dom").Value.ToString <> "" AndAlso Format(Date.Parse(lista_user.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        horaentrada = Format(Date.Parse(SumarHoras(lista_user.Fields("dom_ap2").Value.ToString, lista_user.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(lista_user.Fields("dom_ci2").Value) = False AndAlso Format(Date.Parse(lista_user.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    horasalida = Format(Date.Parse(lista_user.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(lista_user.Fields("dom_ap2").Value) = True OrElse Format(Date.Parse(lista_user.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or horaentrada < unHora Or horasalida < unHora Then
                                    pasada_apert = True
                                    GoTo saleConPasada_apert
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 2 - dia 7 - " & cuenta_m2 & " num_part: " & num_part_m2)
                            End Try
                        End If
                    End If
                End If


            End If
            ' Normal end without a hit. Closing here sets State to 0, so the check at
            ' saleConPasada_apert does not close the recordset again.
            lista_user.Close()
            ' Reasserts False for the no-hit route, including an empty result set, where neither
            ' shift section runs.
            pasada_apert = False

        Catch ex As Exception
            Err.Clear()
            ' This runs when the query, the open or a step outside the per-day Try blocks throws.
            ' The recordset may or may not be open at that point, so State is checked before
            ' closing.
            If Not lista_user Is Nothing Then
                If lista_user.State > 0 Then
                    ' The filter is cleared before Close, and the variable is then set to Nothing,
                    ' so the check at saleConPasada_apert skips it.
                    lista_user.Filter = ""
                    lista_user.Close()
                End If
                lista_user = Nothing
            End If
            ' The generic tag tells this failure apart from the per-day ones. Control then falls
            ' through to saleConPasada_apert, where pasada_apert is still False.
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert")
        End Try
saleConPasada_apert:
        ' This is the only exit. It returns True only when reached by one of the jumps after
        ' pasada_apert was set to True; only those jumps arrive with the recordset still open.
        If Not lista_user Is Nothing AndAlso lista_user.State > 0 Then lista_user.Close()
        ' The value is True only on the jump routes and False on every route that ends normally or
        ' through the outer Catch.
        Return pasada_apert
    End Function

End Module
