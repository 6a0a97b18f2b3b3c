Partial Module Module2_5

    ''' <summary>
    ''' Returns True when today's closing time in a schedule slot for this account and partition is
    ''' already behind the current local time of day. Slot 1 (activo1, *_ci1 closing, *_ap1 opening)
    ''' is checked before slot 2 (activo2, *_ci2, *_ap2). Both slots share the day's delay field
    ''' ret_sal_*. A missing row, inactive slots, a closing time still ahead, or an error all give
    ''' False.
    ''' </summary>
    Private Function pasada_cierre(ByVal cuenta_m5 As String, ByVal num_part_m5 As String) As Boolean

        Dim rs2 As New ADODB.Recordset
        Dim cmd_horario As New ADODB.Command
        ' fecha1_inicio and fecha1_fin are shared by all fourteen blocks and never reset. A block
        ' whose opening or closing time is zero keeps whatever an earlier block left, which for
        ' slot 2 means slot 1's times for the same day. Before any assignment they hold the Date
        ' default, midnight.
        Dim fecha1_inicio As Date
        Dim fecha1_fin As Date
        Dim fecha_actual As Date
        Dim dia_semana As Integer

        ' True is only ever set right before Exit Function. Leaving through an Exit Try, a Catch
        ' or the end of the outer Try therefore always returns False.
        pasada_cierre = False

        Try

            ''verificar dias de la semana
            dia_semana = Weekday(Now, vbMonday)

            ' Only the local time of day is compared. The UTC step is undone by ToLocalTime.
            ' Formatting as 24-hour HH:mm:ss and reading it back with CDate drops the date and
            ' fractions of a second, the same reduction every schedule time gets below. For
            ' example, 14:30:27.812 on any day becomes 14:30:27. dia_semana, from Weekday with
            ' vbMonday, runs from Monday = 1 to Sunday = 7, matching the lun to dom blocks.
            fecha_actual = Now.ToUniversalTime
            fecha_actual = CDate(Format(fecha_actual.ToLocalTime, "HH:mm:ss"))

            ' ''cuales dias tiene el objeto que merecer la pena buscar novedades
            cmd_horario.let_ActiveConnection(dbs)
            cmd_horario.CommandText = "select * from horario where cuenta_mst = ? and num_part = ?"
            ' `& ""` passes an empty string when the argument is Nothing. The declared size is the
            ' text length plus one, so it is never below 1. The parameters bind in order to the
            ' two ? placeholders, so cuenta_mst must be appended before num_part.
            cmd_horario.Parameters.Append(cmd_horario.CreateParameter("cuenta_mst", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Len(cuenta_m5) + 1, cuenta_m5 & ""))
            cmd_horario.Parameters.Append(cmd_horario.CreateParameter("num_part", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Len(num_part_m5) + 1, num_part_m5 & ""))
            ' Only the first matching row is read. Any further rows for the same account and
            ' partition play no part.
            rs2.Open(cmd_horario, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ''objeto activo?
            If Not rs2.EOF Then

                'activo
                If Not IsDBNull(rs2.Fields("activo1").Value) Then
                    ' Only the exact text "True" turns slot 1 on. Any other text, such as "1" or
                    ' "False", leaves it off, and the slot-2 check is reached directly.
                    If rs2.Fields("activo1").Value.ToString = "True" Then


                        'verifica eventos intermitentes del objeto
                        '****************************************************************************************

                        'lunes
                        Try
                            ' Each day block keeps this order: closing time plus delay, then
                            ' opening time, then the overnight test, then the same-day test. Only
                            ' the block whose number equals dia_semana does anything.
                            If dia_semana = 1 Then

                                ' Midnight stands for "not set". A closing time of 00:00:00 is
                                ' skipped and fecha1_fin keeps its earlier value. AndAlso keeps a
                                ' null closing time away from Date.Parse, so it is skipped too.
                                If Not IsDBNull(rs2.Fields("lun_ci1").Value) AndAlso Format(Date.Parse(rs2.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' The field is read as text and re-read as HH:mm:ss. Any date
                                    ' stored with the time is dropped, so the value compares with
                                    ' fecha_actual as a time of day only.
                                    fecha1_fin = CDate(Format(Date.Parse(rs2.Fields("lun_ci1").Value.ToString), "HH:mm:ss"))

                                    ' The day's delay, ret_sal_lun, pushes the closing time later.
                                    ' A null or empty delay fails the second test and is never
                                    ' parsed. A delay of 00:00:00 counts as unset, like the other
                                    ' times.
                                    If Not IsDBNull(rs2.Fields("ret_sal_lun").Value) And rs2.Fields("ret_sal_lun").Value.ToString <> "" AndAlso Format(Date.Parse(rs2.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' The closing time becomes the time of day of SumarHoras's
                                        ' result for the closing time and the delay. Any date part
                                        ' in that result is dropped by the format.
                                        fecha1_fin = CDate(Format(Date.Parse(SumarHoras(rs2.Fields("lun_ci1").Value.ToString, rs2.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss"))

                                    End If
                                End If

                                ' Same zero rule for the opening time. A zero opening time leaves
                                ' fecha1_inicio at its earlier value, and so does a null one.
                                If Not IsDBNull(rs2.Fields("lun_ap1").Value) AndAlso Format(Date.Parse(rs2.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha1_inicio = CDate(Format(Date.Parse(rs2.Fields("lun_ap1").Value.ToString), "HH:mm:ss"))
                                End If

                                ''evento de horario que alcanzó a sucederse en horas días anteriores
                                If fecha1_inicio > fecha1_fin Then

                                    ' Reached when the opening time is later than the closing
                                    ' time, meaning the shift runs over midnight. The 23:59:59
                                    ' bound goes through the same time-only conversion as
                                    ' fecha_actual. Both tests below also need fecha_actual at or
                                    ' before 23:59:59, which holds at every second of the day.
                                    Dim fecha1_busqueda_fin As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    ''inicio del evento es mayor que la hora actual espere.. 
                                    ''el fin del evento del dia anterior se sucede ya hoy
                                    If fecha_actual <= fecha1_busqueda_fin And fecha1_inicio < fecha_actual Then
                                        ' Exit Try leaves only Monday's slot-1 block. Control then
                                        ' runs through the other day blocks, which do not match
                                        ' today, and on to the slot-2 check for Monday. Slot 2 can
                                        ' still return True, so a closing time that is still ahead
                                        ' in slot 1 does not decide the result by itself.
                                        pasada_cierre = False
                                        Exit Try

                                    End If


                                    ''fin del evento es mayor que la hora de inicio y el inicio es menor que la hora actual
                                    If fecha_actual <= fecha1_busqueda_fin And fecha1_fin > fecha_actual Then
                                        ' Last night's shift is still open. With the same 22:00 to
                                        ' 06:00 shift, at 05:00 the result is False. Between 06:00
                                        ' and 22:00 neither test matches, and the same-day test
                                        ' below decides True.
                                        pasada_cierre = False
                                        Exit Try

                                    End If

                                End If

                                ''solo termino este objeto
                                ''el fin  del evento es mayor que la hora de inicio y el inicio es menor que la hora actual
                                If fecha1_fin > fecha_actual Then
                                    ' This is the same-day test, which overnight shifts also
                                    ' reach. The comparison is strict, so a time equal to the
                                    ' closing time counts as passed. For example, with a closing
                                    ' of 18:00, 17:59:59 gives False and 18:00:00 gives True.
                                    pasada_cierre = False
                                    Exit Try
                                End If

                                ' Slot 1's closing time has passed. The function returns at once when
                                ' slot 2 is not active; with slot 2 active, slot 2 gives the answer.
                                If Not IsDBNull(rs2.Fields("activo2").Value) AndAlso rs2.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function


                            End If
                        Catch Ex As Exception
                            ' Any parse failure in Monday's slot-1 fields lands here, such as an
                            ' unreadable opening or closing time. It is logged, slot 1
                            ' gives no answer, and the slot-2 check still runs.
                            Err.Clear()
                            errors_log(Ex.Message, "Servicio Eventos - Module2.5 - Pasada Cierre - Activo 1 -  Dia 1 -  Cuenta - " & cuenta_m5 & " num_part - " & num_part_m5)
                        End Try

                        'martes
                        Try

                            ' Tuesday follows the same steps with the mar_* fields and
                            ' ret_sal_mar. The delay test is split into two nested Ifs, with the
                            ' same effect as the single condition on the other days.
                            If dia_semana = 2 Then

                                If Not IsDBNull(rs2.Fields("mar_ci1").Value) AndAlso Format(Date.Parse(rs2.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha1_fin = CDate(Format(Date.Parse(rs2.Fields("mar_ci1").Value.ToString), "HH:mm:ss"))

                                    If Not IsDBNull(rs2.Fields("ret_sal_mar").Value) And rs2.Fields("ret_sal_mar").Value.ToString <> "" Then

                                        If Format(Date.Parse(rs2.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            fecha1_fin = CDate(Format(Date.Parse(SumarHoras(rs2.Fields("mar_ci1").Value.ToString, rs2.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss"))

                                        End If
                                    End If
                                End If


                                If Not IsDBNull(rs2.Fields("mar_ap1").Value) AndAlso Format(Date.Parse(rs2.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha1_inicio = CDate(Format(Date.Parse(rs2.Fields("mar_ap1").Value.ToString), "HH:mm:ss"))
                                End If

                                ''evento de horario que alcanzó a sucederse en horas días anteriores
                                If fecha1_inicio > fecha1_fin Then

                                    Dim fecha1_busqueda_fin As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    'inicio del evento es mayor que la hora actual espere.. 
                                    'el fin del evento del dia anterior se sucede ya hoy
                                    If fecha_actual <= fecha1_busqueda_fin And fecha1_inicio < fecha_actual Then
                                        pasada_cierre = False
                                        Exit Try

                                    End If

                                    ''fin del evento es mayor que la hora de inicio y el inicio es menor que la hora actual
                                    If fecha_actual <= fecha1_busqueda_fin And fecha1_fin > fecha_actual Then
                                        pasada_cierre = False
                                        Exit Try

                                    End If

                                End If

                                ''solo termino este objeto
                                ''el fin  del evento es mayor que la hora de inicio y el inicio es menor que la hora actual
                                If fecha1_fin > fecha_actual Then
                                    pasada_cierre = False
                                    Exit Try

                                End If


                                If Not IsDBNull(rs2.Fields("activo2").Value) AndAlso rs2.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function

                            End If


                        Catch Ex As Exception
                            Err.Clear()
                            errors_log(Ex.Message, "Servicio Eventos - Module2.5 - Pasada Cierre - Activo 1 -  Dia 2 -  Cuenta - " & cuenta_m5 & " num_part - " & num_part_m5)
                        End Try

                        'miercoles
                        Try
                            ' Wednesday follows the same steps with mie_ci1, mie_ap1 and
                            ' ret_sal_mie.
                            If dia_semana = 3 Then


                                If Not IsDBNull(rs2.Fields("mie_ci1").Value) AndAlso Format(Date.Parse(rs2.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha1_fin = CDate(Format(Date.Parse(rs2.Fields("mie_ci1").Value.ToString), "HH:mm:ss"))

                                    If Not IsDBNull(rs2.Fields("ret_sal_mie").Value) And rs2.Fields("ret_sal_mie").Value.ToString <> "" AndAlso Format(Date.Parse(rs2.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        fecha1_fin = CDate(Format(Date.Parse(SumarHoras(rs2.Fields("mie_ci1").Value.ToString, rs2.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss"))

                                    End If
                                End If
                                If Not IsDBNull(rs2.Fields("mie_ap1").Value) AndAlso Format(Date.Parse(rs2.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha1_inicio = CDate(Format(Date.Parse(rs2.Fields("mie_ap1").Value.ToString), "HH:mm:ss"))
                                End If

                                ''evento de horario que alcanzó a sucederse en horas días anteriores
                                If fecha1_inicio > fecha1_fin Then

                                    Dim fecha1_busqueda_fin As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    'inicio del evento es mayor que la hora actual espere.. 
                                    'el fin del evento del dia anterior se sucede ya hoy
                                    If fecha_actual <= fecha1_busqueda_fin And fecha1_inicio < fecha_actual Then
                                        pasada_cierre = False
                                        Exit Try

                                    End If

                                    ''fin del evento es mayor que la hora de inicio y el inicio es menor que la hora actual
                                    If fecha_actual <= fecha1_busqueda_fin And fecha1_fin > fecha_actual Then
                                        pasada_cierre = False
                                        Exit Try

                                    End If

                                End If


                                ''solo termino este objeto
                                ''el fin  del evento es mayor que la hora de inicio y el inicio es menor que la hora actual
                                If fecha1_fin > fecha_actual Then
                                    pasada_cierre = False
                                    Exit Try

                                End If

                                If Not IsDBNull(rs2.Fields("activo2").Value) AndAlso rs2.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function

                            End If

                        Catch Ex As Exception
                            Err.Clear()
                            errors_log(Ex.Message, "Servicio Eventos - Module2.5 - pasada_cierre - activo 1 - dia 3 - " & cuenta_m5 & " num_part: " & num_part_m5)
                        End Try

                        'jueves
                        Try
                            ' Thursday follows the same steps with jue_ci1, jue_ap1 and
                            ' ret_sal_jue.
                            If dia_semana = 4 Then


                                If Not IsDBNull(rs2.Fields("jue_ci1").Value) AndAlso Format(Date.Parse(rs2.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha1_fin = CDate(Format(Date.Parse(rs2.Fields("jue_ci1").Value.ToString), "HH:mm:ss"))

                                    If Not IsDBNull(rs2.Fields("ret_sal_jue").Value) And rs2.Fields("ret_sal_jue").Value.ToString <> "" AndAlso Format(Date.Parse(rs2.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        fecha1_fin = CDate(Format(Date.Parse(SumarHoras(rs2.Fields("jue_ci1").Value.ToString, rs2.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss"))

                                    End If
                                End If
                                If Not IsDBNull(rs2.Fields("jue_ap1").Value) AndAlso Format(Date.Parse(rs2.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha1_inicio = CDate(Format(Date.Parse(rs2.Fields("jue_ap1").Value.ToString), "HH:mm:ss"))
                                End If


                                ''evento de horario que alcanzó a sucederse en horas días anteriores
                                If fecha1_inicio > fecha1_fin Then

                                    Dim fecha1_busqueda_fin As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    'inicio del evento es mayor que la hora actual espere.. 
                                    'el fin del evento del dia anterior se sucede ya hoy
                                    If fecha_actual <= fecha1_busqueda_fin And fecha1_inicio < fecha_actual Then
                                        pasada_cierre = False
                                        Exit Try

                                    End If

                                    ''fin del evento es mayor que la hora de inicio y el inicio es menor que la hora actual
                                    If fecha_actual <= fecha1_busqueda_fin And fecha1_fin > fecha_actual Then
                                        pasada_cierre = False
                                        Exit Try

                                    End If

                                End If

                                ''solo termino este objeto
                                ''el fin  del evento es mayor que la hora de inicio y el inicio es menor que la hora actual
                                If fecha1_fin > fecha_actual Then
                                    pasada_cierre = False
                                    Exit Try

                                End If

                                If Not IsDBNull(rs2.Fields("activo2").Value) AndAlso rs2.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function

                            End If
                        Catch Ex As Exception
                            Err.Clear()
                            errors_log(Ex.Message, "Servicio Eventos - Module2.5 - pasada_cierre - activo 1 - dia 4 - " & cuenta_m5 & " num_part: " & num_part_m5)
                        End Try

                        'viernes
                        Try
                            ' Friday follows the same steps with vie_ci1, vie_ap1 and ret_sal_vie.
                            If dia_semana = 5 Then


                                If Not IsDBNull(rs2.Fields("vie_ci1").Value) AndAlso Format(Date.Parse(rs2.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha1_fin = CDate(Format(Date.Parse(rs2.Fields("vie_ci1").Value.ToString), "HH:mm:ss"))

                                    If Not IsDBNull(rs2.Fields("ret_sal_vie").Value) And rs2.Fields("ret_sal_vie").Value.ToString <> "" AndAlso Format(Date.Parse(rs2.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        fecha1_fin = CDate(Format(Date.Parse(SumarHoras(rs2.Fields("vie_ci1").Value.ToString, rs2.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss"))

                                    End If
                                End If
                                If Not IsDBNull(rs2.Fields("vie_ap1").Value) AndAlso Format(Date.Parse(rs2.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha1_inicio = CDate(Format(Date.Parse(rs2.Fields("vie_ap1").Value.ToString), "HH:mm:ss"))
                                End If

                                ''evento de horario que alcanzó a sucederse en horas días anteriores
                                If fecha1_inicio > fecha1_fin Then

                                    Dim fecha1_busqueda_fin As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    ''inicio del evento es mayor que la hora actual espere.. 
                                    ''el fin del evento del dia anterior se sucede ya hoy
                                    If fecha_actual <= fecha1_busqueda_fin And fecha1_inicio < fecha_actual Then
                                        pasada_cierre = False
                                        Exit Try

                                    End If

                                    ''fin del evento es mayor que la hora de inicio y el inicio es menor que la hora actual
                                    If fecha_actual <= fecha1_busqueda_fin And fecha1_fin > fecha_actual Then
                                        pasada_cierre = False
                                        Exit Try

                                    End If

                                End If


                                ''solo termino este objeto
                                ''el fin  del evento es mayor que la hora de inicio y el inicio es menor que la hora actual
                                If fecha1_fin > fecha_actual Then
                                    pasada_cierre = False
                                    Exit Try

                                End If

                                If Not IsDBNull(rs2.Fields("activo2").Value) AndAlso rs2.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function

                            End If
                        Catch Ex As Exception
                            Err.Clear()
                            errors_log(Ex.Message, "Servicio Eventos - Module2.5 - pasada_cierre - activo 1 - dia 5 - " & cuenta_m5 & " num_part: " & num_part_m5)
                        End Try


                        'sabado
                        Try
                            ' Saturday follows the same steps with sab_ci1, sab_ap1 and
                            ' ret_sal_sab.
                            If dia_semana = 6 Then


                                If Not IsDBNull(rs2.Fields("sab_ci1").Value) AndAlso Format(Date.Parse(rs2.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha1_fin = CDate(Format(Date.Parse(rs2.Fields("sab_ci1").Value.ToString), "HH:mm:ss"))

                                    If Not IsDBNull(rs2.Fields("ret_sal_sab").Value) And rs2.Fields("ret_sal_sab").Value.ToString <> "" AndAlso Format(Date.Parse(rs2.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        fecha1_fin = CDate(Format(Date.Parse(SumarHoras(rs2.Fields("sab_ci1").Value.ToString, rs2.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss"))

                                    End If
                                End If
                                If Not IsDBNull(rs2.Fields("sab_ap1").Value) AndAlso Format(Date.Parse(rs2.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha1_inicio = CDate(Format(Date.Parse(rs2.Fields("sab_ap1").Value.ToString), "HH:mm:ss"))
                                End If

                                ''evento de horario que alcanzó a sucederse en horas días anteriores
                                If fecha1_inicio > fecha1_fin Then

                                    Dim fecha1_busqueda_fin As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    'inicio del evento es mayor que la hora actual espere.. 
                                    'el fin del evento del dia anterior se sucede ya hoy
                                    If fecha_actual <= fecha1_busqueda_fin And fecha1_inicio < fecha_actual Then
                                        pasada_cierre = False
                                        Exit Try

                                    End If

                                    ''fin del evento es mayor que la hora de inicio y el inicio es menor que la hora actual
                                    If fecha_actual <= fecha1_busqueda_fin And fecha1_fin > fecha_actual Then
                                        pasada_cierre = False
                                        Exit Try

                                    End If

                                End If

                                ''solo termino este objeto
                                ''el fin  del evento es mayor que la hora de inicio y el inicio es menor que la hora actual
                                If fecha1_fin > fecha_actual Then
                                    pasada_cierre = False
                                    Exit Try

                                End If

                                If Not IsDBNull(rs2.Fields("activo2").Value) AndAlso rs2.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function

                            End If
                        Catch Ex As Exception
                            Err.Clear()
                            errors_log(Ex.Message, "Servicio Eventos - Module2.5 - pasada_cierre - activo 1 - dia 6 - " & cuenta_m5 & " num_part: " & num_part_m5)
                        End Try

                        'domingo

                        Try
                            ' Sunday, day 7, follows the same steps with dom_ci1, dom_ap1 and
                            ' ret_sal_dom.
                            If dia_semana = 7 Then


                                If Not IsDBNull(rs2.Fields("dom_ci1").Value) AndAlso Format(Date.Parse(rs2.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha1_fin = CDate(Format(Date.Parse(rs2.Fields("dom_ci1").Value.ToString), "HH:mm:ss"))

                                    If Not IsDBNull(rs2.Fields("ret_sal_dom").Value) And rs2.Fields("ret_sal_dom").Value.ToString <> "" AndAlso Format(Date.Parse(rs2.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        fecha1_fin = CDate(Format(Date.Parse(SumarHoras(rs2.Fields("dom_ci1").Value.ToString, rs2.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss"))

                                    End If
                                End If
                                If Not IsDBNull(rs2.Fields("dom_ap1").Value) AndAlso Format(Date.Parse(rs2.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha1_inicio = CDate(Format(Date.Parse(rs2.Fields("dom_ap1").Value.ToString), "HH:mm:ss"))
                                End If

                                ''evento de horario que alcanzó a sucederse en horas días anteriores
                                If fecha1_inicio > fecha1_fin Then

                                    Dim fecha1_busqueda_fin As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    'inicio del evento es mayor que la hora actual espere.. 
                                    'el fin del evento del dia anterior se sucede ya hoy
                                    If fecha_actual <= fecha1_busqueda_fin And fecha1_inicio < fecha_actual Then
                                        pasada_cierre = False
                                        Exit Try

                                    End If

                                    ''fin del evento es mayor que la hora de inicio y el inicio es menor que la hora actual
                                    If fecha_actual <= fecha1_busqueda_fin And fecha1_fin > fecha_actual Then
                                        pasada_cierre = False
                                        Exit Try

                                    End If

                                End If

                                ''solo termino este objeto
                                ''el fin  del evento es mayor que la hora de inicio y el inicio es menor que la hora actual
                                If fecha1_fin > fecha_actual Then
                                    pasada_cierre = False
                                    Exit Try

                                End If

                                If Not IsDBNull(rs2.Fields("activo2").Value) AndAlso rs2.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function

                            End If

                        Catch Ex As Exception
                            Err.Clear()
                            errors_log(Ex.Message, "Servicio Eventos - Module2.5 - pasada_cierre - activo 1 - dia 7 - " & cuenta_m5 & " num_part: " & num_part_m5)
                        End Try


                    End If

                End If
                '***************************************************************************************

                'verifica eventos segundos intermitentes del objeto
                '****************************************************************************************
                'activo2
                If Not IsDBNull(rs2.Fields("activo2").Value) Then
                    ' Slot 2 is reached in five cases: slot 1 is off, slot 1 found its closing
                    ' time still ahead, slot 1 found it passed with slot 2 active, slot 1
                    ' failed, or slot 1's times were unset and left
                    ' nothing to decide. The same exact "True" rule applies to activo2.
                    If rs2.Fields("activo2").Value.ToString = "True" Then


                        Try
                            'lunes
                            If dia_semana = 1 Then

                                ' Slot 2 has its own closing and opening fields but reuses the
                                ' day's delay, ret_sal_lun. A zero slot-2 time leaves slot 1's
                                ' value for today in place.
                                If Not IsDBNull(rs2.Fields("lun_ci2").Value) AndAlso Format(Date.Parse(rs2.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha1_fin = CDate(Format(Date.Parse(rs2.Fields("lun_ci2").Value.ToString), "HH:mm:ss"))

                                    If Not IsDBNull(rs2.Fields("ret_sal_lun").Value) And rs2.Fields("ret_sal_lun").Value.ToString <> "" AndAlso Format(Date.Parse(rs2.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        fecha1_fin = CDate(Format(Date.Parse(SumarHoras(rs2.Fields("lun_ci2").Value.ToString, rs2.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss"))

                                    End If
                                End If
                                If Not IsDBNull(rs2.Fields("lun_ap2").Value) AndAlso Format(Date.Parse(rs2.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha1_inicio = CDate(Format(Date.Parse(rs2.Fields("lun_ap2").Value.ToString), "HH:mm:ss"))
                                End If

                                ''evento de horario que alcanzó a sucederse en horas días anteriores
                                If fecha1_inicio > fecha1_fin Then

                                    Dim fecha1_busqueda_fin As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    'inicio del evento es mayor que la hora actual espere.. 
                                    'el fin del evento del dia anterior se sucede ya hoy
                                    If fecha_actual <= fecha1_busqueda_fin And fecha1_inicio < fecha_actual Then
                                        pasada_cierre = False
                                        ' Unlike slot 1, every outcome in a slot-2 block ends the
                                        ' function. It returns False while the closing time is
                                        ' ahead and True once it has passed. The overall result is
                                        ' therefore slot 2's answer, or slot 1's when slot 2 is inactive.
                                        Exit Function

                                    End If

                                    ''fin del evento es mayor que la hora de inicio y el inicio es menor que la hora actual
                                    If fecha_actual <= fecha1_busqueda_fin And fecha1_fin > fecha_actual Then
                                        pasada_cierre = False
                                        Exit Function

                                    End If

                                End If


                                ''solo termino este objeto
                                ''el fin  del evento es mayor que la hora de inicio y el inicio es menor que la hora actual
                                If fecha1_fin > fecha_actual Then
                                    pasada_cierre = False
                                    Exit Function

                                End If

                                ' Slot 2's closing time, after any delay, is behind the current
                                ' time of day.
                                pasada_cierre = True
                                Exit Function

                            End If
                        Catch Ex As Exception
                            ' A failure in slot 2 is logged. The remaining day blocks do not match
                            ' today, so the function ends with False.
                            Err.Clear()
                            errors_log(Ex.Message, "Servicio Eventos - Module2.5 - pasada_cierre - activo 2 - dia 1 - " & cuenta_m5 & " num_part: " & num_part_m5)
                        End Try

                        Try
                            'martes
                            If dia_semana = 2 Then


                                ' Tuesday's slot 2 follows the same steps with mar_ci2, mar_ap2
                                ' and the shared ret_sal_mar.
                                If Not IsDBNull(rs2.Fields("mar_ci2").Value) AndAlso Format(Date.Parse(rs2.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha1_fin = CDate(Format(Date.Parse(rs2.Fields("mar_ci2").Value.ToString), "HH:mm:ss"))

                                    If Not IsDBNull(rs2.Fields("ret_sal_mar").Value) And rs2.Fields("ret_sal_mar").Value.ToString <> "" AndAlso Format(Date.Parse(rs2.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        fecha1_fin = CDate(Format(Date.Parse(SumarHoras(rs2.Fields("mar_ci2").Value.ToString, rs2.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss"))

                                    End If
                                End If
                                If Not IsDBNull(rs2.Fields("mar_ap2").Value) AndAlso Format(Date.Parse(rs2.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha1_inicio = CDate(Format(Date.Parse(rs2.Fields("mar_ap2").Value.ToString), "HH:mm:ss"))
                                End If

                                'evento de horario que alcanzó a sucederse en horas días anteriores
                                If fecha1_inicio > fecha1_fin Then

                                    Dim fecha1_busqueda_fin As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    ''inicio del evento es mayor que la hora actual espere.. 
                                    ''el fin del evento del dia anterior se sucede ya hoy
                                    If fecha_actual <= fecha1_busqueda_fin And fecha1_inicio < fecha_actual Then
                                        pasada_cierre = False
                                        Exit Function

                                    End If

                                    ''fin del evento es mayor que la hora de inicio y el inicio es menor que la hora actual
                                    If fecha_actual <= fecha1_busqueda_fin And fecha1_fin > fecha_actual Then
                                        pasada_cierre = False
                                        Exit Function

                                    End If

                                End If


                                ''solo termino este objeto
                                ''el fin  del evento es mayor que la hora de inicio y el inicio es menor que la hora actual
                                If fecha1_fin > fecha_actual Then
                                    pasada_cierre = False
                                    Exit Function

                                End If

                                pasada_cierre = True
                                Exit Function


                            End If
                        Catch Ex As Exception
                            Err.Clear()
                            errors_log(Ex.Message, "Servicio Eventos - Module2.5 - pasada_cierre - activo 2 - dia 2 - " & cuenta_m5 & " num_part: " & num_part_m5)
                        End Try

                        Try
                            'mircoles
                            If dia_semana = 3 Then


                                ' Wednesday's slot 2 follows the same steps with mie_ci2, mie_ap2
                                ' and the shared ret_sal_mie.
                                If Not IsDBNull(rs2.Fields("mie_ci2").Value) AndAlso Format(Date.Parse(rs2.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha1_fin = CDate(Format(Date.Parse(rs2.Fields("mie_ci2").Value.ToString), "HH:mm:ss"))

                                    If Not IsDBNull(rs2.Fields("ret_sal_mie").Value) And rs2.Fields("ret_sal_mie").Value.ToString <> "" AndAlso Format(Date.Parse(rs2.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        fecha1_fin = CDate(Format(Date.Parse(SumarHoras(rs2.Fields("mie_ci2").Value.ToString, rs2.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss"))

                                    End If
                                End If
                                If Not IsDBNull(rs2.Fields("mie_ap2").Value) AndAlso Format(Date.Parse(rs2.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha1_inicio = CDate(Format(Date.Parse(rs2.Fields("mie_ap2").Value.ToString), "HH:mm:ss"))
                                End If


                                'evento de horario que alcanzó a sucederse en horas días anteriores
                                If fecha1_inicio > fecha1_fin Then

                                    Dim fecha1_busqueda_fin As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    ''inicio del evento es mayor que la hora actual espere.. 
                                    ''el fin del evento del dia anterior se sucede ya hoy
                                    If fecha_actual <= fecha1_busqueda_fin And fecha1_inicio < fecha_actual Then
                                        pasada_cierre = False
                                        Exit Function

                                    End If

                                    ''fin del evento es mayor que la hora de inicio y el inicio es menor que la hora actual
                                    If fecha_actual <= fecha1_busqueda_fin And fecha1_fin > fecha_actual Then
                                        pasada_cierre = False
                                        Exit Function

                                    End If

                                End If


                                'solo termino este objeto
                                'el fin  del evento es mayor que la hora de inicio y el inicio es menor que la hora actual
                                If fecha1_fin > fecha_actual Then
                                    pasada_cierre = False
                                    Exit Function

                                End If

                                pasada_cierre = True
                                Exit Function

                            End If
                        Catch Ex As Exception
                            Err.Clear()
                            errors_log(Ex.Message, "Servicio Eventos - Module2.5 - pasada_cierre - activo 2 - dia 3 - " & cuenta_m5 & " num_part: " & num_part_m5)
                        End Try

                        Try
                            ' jueves
                            If dia_semana = 4 Then


                                ' Thursday's slot 2 follows the same steps with jue_ci2, jue_ap2
                                ' and the shared ret_sal_jue.
                                If Not IsDBNull(rs2.Fields("jue_ci2").Value) AndAlso Format(Date.Parse(rs2.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha1_fin = CDate(Format(Date.Parse(rs2.Fields("jue_ci2").Value.ToString), "HH:mm:ss"))

                                    If Not IsDBNull(rs2.Fields("ret_sal_jue").Value) And rs2.Fields("ret_sal_jue").Value.ToString <> "" AndAlso Format(Date.Parse(rs2.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        fecha1_fin = CDate(Format(Date.Parse(SumarHoras(rs2.Fields("jue_ci2").Value.ToString, rs2.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss"))

                                    End If
                                End If
                                If Not IsDBNull(rs2.Fields("jue_ap2").Value) AndAlso Format(Date.Parse(rs2.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha1_inicio = CDate(Format(Date.Parse(rs2.Fields("jue_ap2").Value.ToString), "HH:mm:ss"))
                                End If


                                'evento de horario que alcanzó a sucederse en horas días anteriores
                                If fecha1_inicio > fecha1_fin Then

                                    Dim fecha1_busqueda_fin As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    'inicio del evento es mayor que la hora actual espere.. 
                                    'el fin del evento del dia anterior se sucede ya hoy
                                    If fecha_actual <= fecha1_busqueda_fin And fecha1_inicio < fecha_actual Then
                                        pasada_cierre = False
                                        Exit Function

                                    End If

                                    ''fin del evento es mayor que la hora de inicio y el inicio es menor que la hora actual
                                    If fecha_actual <= fecha1_busqueda_fin And fecha1_fin > fecha_actual Then
                                        pasada_cierre = False
                                        Exit Function

                                    End If

                                End If


                                ''solo termino este objeto
                                ''el fin  del evento es mayor que la hora de inicio y el inicio es menor que la hora actual
                                If fecha1_fin > fecha_actual Then
                                    pasada_cierre = False
                                    Exit Function

                                End If

                                pasada_cierre = True
                                Exit Function

                            End If
                        Catch Ex As Exception
                            Err.Clear()
                            errors_log(Ex.Message, "Servicio Eventos - Module2.5 - pasada_cierre - activo 2 - dia 4 - " & cuenta_m5 & " num_part: " & num_part_m5)
                        End Try


                        Try
                            'viernes
                            If dia_semana = 5 Then


                                ' Friday's slot 2 follows the same steps with vie_ci2, vie_ap2 and
                                ' the shared ret_sal_vie.
                                If Not IsDBNull(rs2.Fields("vie_ci2").Value) AndAlso Format(Date.Parse(rs2.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha1_fin = CDate(Format(Date.Parse(rs2.Fields("vie_ci2").Value.ToString), "HH:mm:ss"))

                                    If Not IsDBNull(rs2.Fields("ret_sal_vie").Value) And rs2.Fields("ret_sal_vie").Value.ToString <> "" AndAlso Format(Date.Parse(rs2.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        fecha1_fin = CDate(Format(Date.Parse(SumarHoras(rs2.Fields("vie_ci2").Value.ToString, rs2.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss"))

                                    End If
                                End If
                                If Not IsDBNull(rs2.Fields("vie_ap2").Value) AndAlso Format(Date.Parse(rs2.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha1_inicio = CDate(Format(Date.Parse(rs2.Fields("vie_ap2").Value.ToString), "HH:mm:ss"))
                                End If


                                'evento de horario que alcanzó a sucederse en horas días anteriores
                                If fecha1_inicio > fecha1_fin Then

                                    Dim fecha1_busqueda_fin As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")


                                    'inicio del evento es mayor que la hora actual espere.. 
                                    'el fin del evento del dia anterior se sucede ya hoy
                                    If fecha_actual <= fecha1_busqueda_fin And fecha1_inicio < fecha_actual Then
                                        pasada_cierre = False
                                        Exit Function

                                    End If

                                    ''fin del evento es mayor que la hora de inicio y el inicio es menor que la hora actual
                                    If fecha_actual <= fecha1_busqueda_fin And fecha1_fin > fecha_actual Then
                                        pasada_cierre = False
                                        Exit Function

                                    End If

                                End If


                                ''solo termino este objeto
                                ''el fin  del evento es mayor que la hora de inicio y el inicio es menor que la hora actual
                                If fecha1_fin > fecha_actual Then
                                    pasada_cierre = False
                                    Exit Function

                                End If

                                pasada_cierre = True
                                Exit Function

                            End If
                        Catch Ex As Exception
                            Err.Clear()
                            errors_log(Ex.Message, "Servicio Eventos - Module2.5 - pasada_cierre - activo 2 - dia 5 - " & cuenta_m5 & " num_part: " & num_part_m5)
                        End Try


                        Try
                            'sabado
                            If dia_semana = 6 Then

                                ' Saturday's slot 2 follows the same steps with sab_ci2, sab_ap2
                                ' and the shared ret_sal_sab.
                                If Not IsDBNull(rs2.Fields("sab_ci2").Value) AndAlso Format(Date.Parse(rs2.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha1_fin = CDate(Format(Date.Parse(rs2.Fields("sab_ci2").Value.ToString), "HH:mm:ss"))

                                    If Not IsDBNull(rs2.Fields("ret_sal_sab").Value) And rs2.Fields("ret_sal_sab").Value.ToString <> "" AndAlso Format(Date.Parse(rs2.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        fecha1_fin = CDate(Format(Date.Parse(SumarHoras(rs2.Fields("sab_ci2").Value.ToString, rs2.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss"))

                                    End If
                                End If
                                If Not IsDBNull(rs2.Fields("sab_ap2").Value) AndAlso Format(Date.Parse(rs2.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha1_inicio = CDate(Format(Date.Parse(rs2.Fields("sab_ap2").Value.ToString), "HH:mm:ss"))
                                End If

                                ''evento de horario que alcanzó a sucederse en horas días anteriores
                                If fecha1_inicio > fecha1_fin Then

                                    Dim fecha1_busqueda_fin As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    ''inicio del evento es mayor que la hora actual espere.. 
                                    ''el fin del evento del dia anterior se sucede ya hoy
                                    If fecha_actual <= fecha1_busqueda_fin And fecha1_inicio < fecha_actual Then
                                        pasada_cierre = False
                                        Exit Function

                                    End If

                                    ''fin del evento es mayor que la hora de inicio y el inicio es menor que la hora actual
                                    If fecha_actual <= fecha1_busqueda_fin And fecha1_fin > fecha_actual Then
                                        pasada_cierre = False
                                        Exit Function

                                    End If

                                End If


                                ''solo termino este objeto
                                ''el fin  del evento es mayor que la hora de inicio y el inicio es menor que la hora actual
                                If fecha1_fin > fecha_actual Then
                                    pasada_cierre = False
                                    Exit Function

                                End If

                                pasada_cierre = True
                                Exit Function

                            End If
                        Catch Ex As Exception
                            Err.Clear()
                            errors_log(Ex.Message, "Servicio Eventos - Module2.5 - pasada_cierre - activo 2 - dia 6 - " & cuenta_m5 & " num_part: " & num_part_m5)
                        End Try


                        Try
                            'domingo
                            If dia_semana = 7 Then

                                ' Sunday's slot 2 follows the same steps with dom_ci2, dom_ap2 and
                                ' the shared ret_sal_dom.
                                If Not IsDBNull(rs2.Fields("dom_ci2").Value) AndAlso Format(Date.Parse(rs2.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha1_fin = CDate(Format(Date.Parse(rs2.Fields("dom_ci2").Value.ToString), "HH:mm:ss"))

                                    If Not IsDBNull(rs2.Fields("ret_sal_dom").Value) And rs2.Fields("ret_sal_dom").Value.ToString <> "" AndAlso Format(Date.Parse(rs2.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        fecha1_fin = CDate(Format(Date.Parse(SumarHoras(rs2.Fields("dom_ci2").Value.ToString, rs2.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss"))

                                    End If
                                End If
                                If Not IsDBNull(rs2.Fields("dom_ap2").Value) AndAlso Format(Date.Parse(rs2.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fecha1_inicio = CDate(Format(Date.Parse(rs2.Fields("dom_ap2").Value.ToString), "HH:mm:ss"))
                                End If


                                ''evento de horario que alcanzó a sucederse en horas días anteriores
                                If fecha1_inicio > fecha1_fin Then

                                    Dim fecha1_busqueda_fin As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")


                                    'inicio del evento es mayor que la hora actual espere.. 
                                    'el fin del evento del dia anterior se sucede ya hoy
                                    If fecha_actual <= fecha1_busqueda_fin And fecha1_inicio < fecha_actual Then
                                        pasada_cierre = False
                                        Exit Function

                                    End If

                                    ''fin del evento es mayor que la hora de inicio y el inicio es menor que la hora actual
                                    If fecha_actual <= fecha1_busqueda_fin And fecha1_fin > fecha_actual Then
                                        pasada_cierre = False
                                        Exit Function

                                    End If

                                End If


                                ''solo termino este objeto
                                ''el fin  del evento es mayor que la hora de inicio y el inicio es menor que la hora actual
                                If fecha1_fin > fecha_actual Then
                                    pasada_cierre = False
                                    Exit Function

                                End If

                                pasada_cierre = True
                                Exit Function

                            End If
                        Catch Ex As Exception
                            Err.Clear()
                            errors_log(Ex.Message, "Servicio Eventos - Module2.5 - pasada_cierre - activo 2 - dia 7     - " & cuenta_m5 & " num_part: " & num_part_m5)
                        End Try

                    End If
                End If
                '****************************************************************************************


            End If


            ' Reached when no block returned. This covers a missing row, both slots off, or no
            ' slot answering for today, whether through slot 1's Exit Try or a logged failure.
            rs2.Close()

            ' A closing time still ahead, or no usable schedule, both give False.
            pasada_cierre = False
            Exit Function


        Catch Ex As Exception
            ' Failures outside the per-day blocks land here, in the query, the open, or reading
            ' the activo fields. pasada_cierre is still False at this point, so the function
            ' returns False. The error is logged twice, once with the account and partition and
            ' once with only the function name.
            Err.Clear()
            If Not rs2 Is Nothing Then
                If rs2.State > 0 Then
                    rs2.Filter = ""
                    rs2.Close()
                End If
                rs2 = Nothing
            End If
            errors_log(Ex.Message, "Servicio Eventos - Module2.5 - Pasada Cierre -  -  Cuenta - " & cuenta_m5 & " num_part - " & num_part_m5)
            errors_log(Ex.Message, "Servicio Eventos - Module2.5 - pasada_cierre")

        Finally
            If Not rs2 Is Nothing AndAlso rs2.State > 0 Then rs2.Close()
        End Try

    End Function

End Module
