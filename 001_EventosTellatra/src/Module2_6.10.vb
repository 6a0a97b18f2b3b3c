Imports ADODB
Partial Module Module2_6

    ''' <summary>
    ''' Doubles every single quote so the value can sit inside a quoted SQL literal, for example
    ''' O'Brien becomes O''Brien. Concatenating with an empty string first turns Nothing into an
    ''' empty string and any other object into its text, so the result is never Nothing.
    ''' </summary>
    Private Function texto_sql(valor As Object) As String
        Return Replace(valor & "", "'", "''")
    End Function

    ''' <summary>
    ''' Handles one opening report, passed as a positional Object array. It first tries to match the
    ''' report to a user row of the account and partition, using that user's name in the event text.
    ''' If no user matches, the lookup is skipped, or it fails, the second half runs with the
    ''' report's own description instead. Each path picks one of three labels, queues or files the
    ''' event, and starts a notification thread. Exceptions are logged and not thrown, apart from
    ''' the array reads below, which sit outside every Try.
    ''' </summary>
    Friend Sub apertura_CID(array_apertura_m6 As Object())

        ' The array needs at least 16 elements, indexes 0 to 15. A shorter array throws an
        ' IndexOutOfRangeException on these reads, which come before any Try, so the exception
        ' reaches the caller.
        Dim account_mst = array_apertura_m6(0)
        Dim num_part = array_apertura_m6(1)
        Dim codigo = array_apertura_m6(2)
        Dim usuario = array_apertura_m6(3)
        Dim evento = array_apertura_m6(4)
        Dim info_1 = array_apertura_m6(5)
        Dim descripcion = array_apertura_m6(6)
        Dim zona = array_apertura_m6(7)
        Dim particion = array_apertura_m6(8)
        Dim linea_gral = array_apertura_m6(9)
        Dim info_codigo = array_apertura_m6(10)
        Dim tipo_mensaje = array_apertura_m6(11)
        Dim part_melviza = array_apertura_m6(12)
        Dim holiday_on = array_apertura_m6(13)
        Dim info_extra = array_apertura_m6(14)
        Dim usuario_alt = array_apertura_m6(15)

        Dim rs17 As New Recordset
        Dim jj As Recordset
        Dim evento_registrado As Boolean = False
        ' Declared with upper bound 3, so it has four slots. Only the first three are set to empty
        ' strings, and these three fill elements 11 to 13 of every notification array below. Slot
        ' 3 is never read.
        Dim array_clientes_datos_c_r(3) As String
        array_clientes_datos_c_r(0) = ""
        array_clientes_datos_c_r(1) = ""
        array_clientes_datos_c_r(2) = ""

        Try
            ' A user number that Val reads as zero, such as "0", "" or a non-numeric text, is
            ' replaced by the alternate user when that is positive. For example, usuario "0" with
            ' usuario_alt 15 gives usuario 15. And does not short-circuit, so usuario_alt is
            ' compared even when Val(usuario) is nonzero.
            If Val(usuario) = 0 And usuario_alt > 0 Then
                usuario = usuario_alt
            End If

            rs17 = New Recordset
            ' Loads every user row for this account and partition, read-only. Rows are walked
            ' forward with MoveNext until EOF, and the recordset stays open until fin_apertura or
            ' the outer Catch.
            rs17.Open("select * from usuarios where cuenta_mst = '" & texto_sql(account_mst) & "' and num_part = '" & texto_sql(num_part) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            Try
                ' The per-user matching runs only when info_extra is shorter than three characters
                ' (Nothing counts as length 0) and verifica_evento accepts the code and event.
                ' Otherwise control falls straight through to the description-based section after
                ' this Try.
                If Len(info_extra) < 3 AndAlso verifica_evento(codigo, evento) Then
                    Do Until rs17.EOF

                        ' Each row's usr field is converted with CInt and passed with usuario to
                        ' us_zn1_id. A non-numeric usr throws here, which ends the loop in the
                        ' inner Catch and lets the second section run. The first row for which the
                        ' call returns True is the only one handled.
                        If us_zn1_id(CInt(rs17.Fields("usr").Value.ToString), usuario) Then

                            ' fuera_apert is tested before pasada_apert. An opening for which both
                            ' return True is therefore labelled only as after hours.
                            If fuera_apert(account_mst, num_part) Then

                                jj = New Recordset
                                ' Looks up linea_gral in deshabilita_est. With no row, the event
                                ' goes to temp_dat_id_m6. With a row, it goes to hist_dat_id
                                ' together with an automatic-dispatch note and the current time
                                ' and date. varios_apertura is called on both branches.
                                jj.Open("select * from deshabilita_est where numero = '" & texto_sql(linea_gral) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                If jj.EOF Then
                                    If idioma = "English" Then
                                        ' The event text is built as "codigo - (info_codigo)" and
                                        ' the user text as "name - (usuario)". For example, codigo
                                        ' E401, info_codigo OP, name Night shift and user 7 give
                                        ' "E401 - (OP)" and "Night shift - (7)". Element 9 is the
                                        ' fixed "O" and element 14 is Nothing.
                                        temp_dat_id_m6({account_mst, zona, particion, "OPENING AFTER HOURS", "2", codigo & " - (" & info_codigo & ")", rs17.Fields("nombre").Value.ToString & " - (" & usuario & ")", num_part, linea_gral, "O", tipo_mensaje, part_melviza, holiday_on, "", Nothing})
                                    Else
                                        temp_dat_id_m6({account_mst, zona, particion, "APERTURA FUERA DE HORARIO", "2", codigo & " - (" & info_codigo & ")", rs17.Fields("nombre").Value.ToString & " - (" & usuario & ")", num_part, linea_gral, "O", tipo_mensaje, part_melviza, holiday_on, "", Nothing})
                                    End If

                                    evento_registrado = True
                                    If varios_apertura(account_mst, num_part, zona, particion) Then
                                    End If
                                Else
                                    If idioma = "English" Then
                                        ' Converting Now to UTC and back to local time gives the
                                        ' local clock again. HH is the 24-hour field, so 9:07:05
                                        ' pm formats as 21:07:05.
                                        Call hist_dat_id({account_mst, num_part, codigo, "OPENING AFTER HOURS", "2", rs17.Fields("nombre").Value.ToString & " - (" & usuario & ")", zona, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", part_melviza, holiday_on, Nothing})
                                    Else
                                        Call hist_dat_id({account_mst, num_part, codigo, "APERTURA FUERA DE HORARIO", "2", rs17.Fields("nombre").Value.ToString & " - (" & usuario & ")", zona, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", part_melviza, holiday_on, Nothing})
                                    End If

                                    evento_registrado = True
                                    varios_apertura(account_mst, num_part, zona, particion)

                                End If
                                jj.Close()


                                If idioma = "English" Then
                                    ' The notification runs on a new thread and starts whatever
                                    ' the deshabilita_est lookup found. The thread is stored in
                                    ' the shared thread_sms_whats, which each call overwrites, and
                                    ' this method never waits for it. Object values such as
                                    ' usuario are converted to String as the array is built, and
                                    ' elements 9 and 10 are empty strings.
                                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(New String() {account_mst, zona, particion, "OPENING AFTER HOURS", "2", codigo, rs17.Fields("nombre").Value.ToString & " - (" & usuario & ")", num_part, usuario, "", "", array_clientes_datos_c_r(0), array_clientes_datos_c_r(1), array_clientes_datos_c_r(2), Nothing})
                                Else
                                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(New String() {account_mst, zona, particion, "APERTURA FUERA DE HORARIO", "2", codigo, rs17.Fields("nombre").Value.ToString & " - (" & usuario & ")", num_part, usuario, "", "", array_clientes_datos_c_r(0), array_clientes_datos_c_r(1), array_clientes_datos_c_r(2), Nothing})
                                End If

                            Else

                                ' Reached only when fuera_apert returned False. A True result from
                                ' pasada_apert selects the late-opening label.
                                If pasada_apert(account_mst, num_part) Then
                                    jj = New Recordset
                                    jj.Open("select * from deshabilita_est where numero = '" & texto_sql(linea_gral) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                    If jj.EOF Then
                                        If idioma = "English" Then
                                            ' In both languages the fifth element here is the
                                            ' panel's info_1, while both notification calls in this
                                            ' branch pass "2".
                                            temp_dat_id_m6({account_mst, zona, particion, "OPENING HOURS LAST", info_1, codigo & " - (" & info_codigo & ")", rs17.Fields("nombre").Value.ToString & " - (" & usuario & ")", num_part, linea_gral, "O", tipo_mensaje, part_melviza, holiday_on, "", Nothing})
                                        Else
                                            temp_dat_id_m6({account_mst, zona, particion, "APERTURA PASADA DE HORARIO", info_1, codigo & " - (" & info_codigo & ")", rs17.Fields("nombre").Value.ToString & " - (" & usuario & ")", num_part, linea_gral, "O", tipo_mensaje, part_melviza, holiday_on, "", Nothing})
                                        End If

                                        evento_registrado = True
                                        If varios_apertura(account_mst, num_part, zona, particion) Then
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            Call hist_dat_id({account_mst, num_part, codigo, "OPENING HOURS LAST", info_1, rs17.Fields("nombre").Value.ToString & " - (" & usuario & ")", zona, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", part_melviza, holiday_on, Nothing})
                                        Else
                                            Call hist_dat_id({account_mst, num_part, codigo, "APERTURA PASADA DE HORARIO", info_1, rs17.Fields("nombre").Value.ToString & " - (" & usuario & ")", zona, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", part_melviza, holiday_on, Nothing})
                                        End If

                                        evento_registrado = True
                                        varios_apertura(account_mst, num_part, zona, particion)
                                    End If
                                    jj.Close()
                                    If idioma = "English" Then
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {account_mst, zona, particion, "OPENING HOURS LAST", "2", codigo, rs17.Fields("nombre").Value.ToString & " - (" & usuario & ")", num_part, usuario, "", "", array_clientes_datos_c_r(0), array_clientes_datos_c_r(1), array_clientes_datos_c_r(2), Nothing})
                                    Else
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {account_mst, zona, particion, "APERTURA PASADA DE HORARIO", "2", codigo, rs17.Fields("nombre").Value.ToString & " - (" & usuario & ")", num_part, usuario, "", "", array_clientes_datos_c_r(0), array_clientes_datos_c_r(1), array_clientes_datos_c_r(2), Nothing})
                                    End If


                                Else

                                    ' Neither label applies, so the panel's own evento and info_1
                                    ' are used unchanged. That is why this branch has no language
                                    ' switch for the queued event or the notification, only for
                                    ' the dispatch note given to hist_dat_id.
                                    jj = New Recordset
                                    jj.Open("select * from deshabilita_est where numero = '" & texto_sql(linea_gral) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                    If jj.EOF Then
                                        temp_dat_id_m6({account_mst, zona, particion, evento, info_1, codigo & " - (" & info_codigo & ")", rs17.Fields("nombre").Value.ToString & " - (" & usuario & ")", num_part, linea_gral, "O", tipo_mensaje, part_melviza, holiday_on, "", Nothing})
                                        evento_registrado = True
                                        If varios_apertura(account_mst, num_part, zona, particion) Then
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            Call hist_dat_id({account_mst, num_part, codigo, evento, info_1, rs17.Fields("nombre").Value.ToString & " - (" & usuario & ")", zona, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", part_melviza, holiday_on, Nothing})
                                        Else
                                            Call hist_dat_id({account_mst, num_part, codigo, evento, info_1, rs17.Fields("nombre").Value.ToString & " - (" & usuario & ")", zona, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", part_melviza, holiday_on, Nothing})
                                        End If
                                        evento_registrado = True
                                        varios_apertura(account_mst, num_part, zona, particion)
                                    End If
                                    jj.Close()
                                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(New String() {account_mst, zona, particion, evento, info_1, codigo, rs17.Fields("nombre").Value.ToString & " - (" & usuario & ")", num_part, usuario, "", "", array_clientes_datos_c_r(0), array_clientes_datos_c_r(1), array_clientes_datos_c_r(2), Nothing})

                                End If
                            End If
                            ' After the first matching user is handled, this jump skips the
                            ' remaining rows and the whole description-based section. rs17 is then
                            ' closed at fin_apertura.
                            GoTo fin_apertura
                        End If
                        rs17.MoveNext()
                    Loop
                End If

            Catch ex As Exception
                ' The failure is logged with the account, zone, partition, code and description.
                ' Unless the matched user's event was already recorded, execution then continues
                ' into the second section, so the event can still be handled from its description.
                Err.Clear()
                If Not jj Is Nothing AndAlso jj.State > 0 Then jj.Close()
                Call errors_log(ex.Message, "Servicio Eventos - Module2.6 - aperturaCID 1" & account_mst & " - " & zona & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                If evento_registrado Then GoTo fin_apertura
            End Try


            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            'Apertura Fuera de Protocolo
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            If fuera_apert(account_mst, num_part) Then

                ' Reached when no user row matched, when the matching was skipped by the
                ' info_extra or verifica_evento check, or when it threw before the matched user's
                ' event was recorded. Here the user text is built from descripcion rather than a
                ' user name, for example "Front door - (7)".
                Try

                    ' Runs the same deshabilita_est choice as the user-based branch. No row sends
                    ' the event to temp_dat_id_m6 with "O", and a row files it through hist_dat_id
                    ' as automatically dispatched.
                    jj = New Recordset
                    jj.Open("select * from deshabilita_est where numero = '" & texto_sql(linea_gral) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    If jj.EOF Then
                        If idioma = "English" Then
                            temp_dat_id_m6({account_mst, zona, particion, "OPENING AFTER HOURS", "2", codigo & " - (" & info_codigo & ")", descripcion & " - (" & usuario & ")", num_part, linea_gral, "O", tipo_mensaje, part_melviza, holiday_on, "", Nothing})
                        Else
                            temp_dat_id_m6({account_mst, zona, particion, "APERTURA FUERA DE HORARIO", "2", codigo & " - (" & info_codigo & ")", descripcion & " - (" & usuario & ")", num_part, linea_gral, "O", tipo_mensaje, part_melviza, holiday_on, "", Nothing})
                        End If

                        If varios_apertura(account_mst, num_part, zona, particion) Then
                        End If
                    Else
                        If idioma = "English" Then
                            Call hist_dat_id({account_mst, num_part, codigo, "OPENING AFTER HOURS", "2", descripcion & " - (" & usuario & ")", zona, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", part_melviza, holiday_on, Nothing})
                        Else
                            Call hist_dat_id({account_mst, num_part, codigo, "APERTURA FUERA DE HORARIO", "2", descripcion & " - (" & usuario & ")", zona, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", part_melviza, holiday_on, Nothing})
                        End If

                        varios_apertura(account_mst, num_part, zona, particion)

                    End If
                    jj.Close()

                    If idioma = "English" Then
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {account_mst, zona, particion, "OPENING AFTER HOURS", "2", codigo, descripcion & " - (" & usuario & ")", num_part, usuario, "", "", array_clientes_datos_c_r(0), array_clientes_datos_c_r(1), array_clientes_datos_c_r(2), Nothing})
                    Else
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {account_mst, zona, particion, "APERTURA FUERA DE HORARIO", "2", codigo, descripcion & " - (" & usuario & ")", num_part, usuario, "", "", array_clientes_datos_c_r(0), array_clientes_datos_c_r(1), array_clientes_datos_c_r(2), Nothing})
                    End If

                    Exit Try
                Catch ex As Exception
                    Err.Clear()
                    If Not jj Is Nothing AndAlso jj.State > 0 Then jj.Close()
                    Call errors_log(ex.Message, "Servicio Eventos - Module2.6 - aperturaCID 2" & account_mst & " - " & zona & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                End Try

            Else

                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                'Apertura PASADA
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                Try
                    ' Evaluated only when fuera_apert returned False for this account and
                    ' partition. fuera_apert is called again here rather than reusing the result
                    ' from the user loop, so the two calls can differ if the underlying data
                    ' changes.
                    If pasada_apert(account_mst, num_part) Then

                        jj = New Recordset
                        jj.Open("select * from deshabilita_est where numero = '" & texto_sql(linea_gral) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If jj.EOF Then

                            If idioma = "English" Then
                                ' Both languages here pass info_1 as the fifth element, in the
                                ' queued event and, unlike the user-based late branch, in the
                                ' notification too.
                                temp_dat_id_m6({account_mst, zona, particion, "OPENING HOURS LAST", info_1, codigo & " - (" & info_codigo & ")", descripcion & " - (" & usuario & ")", num_part, linea_gral, "O", tipo_mensaje, part_melviza, holiday_on, "", Nothing})
                            Else
                                temp_dat_id_m6({account_mst, zona, particion, "APERTURA PASADA DE HORARIO", info_1, codigo & " - (" & info_codigo & ")", descripcion & " - (" & usuario & ")", num_part, linea_gral, "O", tipo_mensaje, part_melviza, holiday_on, "", Nothing})
                            End If

                            If varios_apertura(account_mst, num_part, zona, particion) Then
                            End If
                        Else
                            If idioma = "English" Then
                                Call hist_dat_id({account_mst, num_part, codigo, "OPENING HOURS LAST", info_1, descripcion & " - (" & usuario & ")", zona, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", part_melviza, holiday_on, Nothing})
                            Else
                                Call hist_dat_id({account_mst, num_part, codigo, "APERTURA PASADA DE HORARIO", info_1, descripcion & " - (" & usuario & ")", zona, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", part_melviza, holiday_on, Nothing})
                            End If

                            varios_apertura(account_mst, num_part, zona, particion)
                        End If
                        jj.Close()
                        If idioma = "English" Then
                            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(New String() {account_mst, zona, particion, "OPENING HOURS LAST", info_1, codigo, descripcion & " - (" & usuario & ")", num_part, usuario, "", "", array_clientes_datos_c_r(0), array_clientes_datos_c_r(1), array_clientes_datos_c_r(2), Nothing})
                        Else
                            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(New String() {account_mst, zona, particion, "APERTURA PASADA DE HORARIO", info_1, codigo, descripcion & " - (" & usuario & ")", num_part, usuario, "", "", array_clientes_datos_c_r(0), array_clientes_datos_c_r(1), array_clientes_datos_c_r(2), Nothing})
                        End If

                    Else
                        ' The fallback case uses the panel's evento and info_1 unchanged,
                        ' mirroring the user-based default branch but with descripcion as the user
                        ' text.
                        jj = New Recordset
                        jj.Open("select * from deshabilita_est where numero = '" & texto_sql(linea_gral) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If jj.EOF Then
                            temp_dat_id_m6({account_mst, zona, particion, evento, info_1, codigo & " - (" & info_codigo & ")", descripcion & " - (" & usuario & ")", num_part, linea_gral, "O", tipo_mensaje, part_melviza, holiday_on, "", Nothing})
                            If varios_apertura(account_mst, num_part, zona, particion) Then
                            End If
                        Else
                            If idioma = "English" Then
                                Call hist_dat_id({account_mst, num_part, codigo, evento, info_1, descripcion & " - (" & usuario & ")", zona, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", part_melviza, holiday_on, Nothing})
                            Else
                                Call hist_dat_id({account_mst, num_part, codigo, evento, info_1, descripcion & " - (" & usuario & ")", zona, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", part_melviza, holiday_on, Nothing})
                            End If
                            varios_apertura(account_mst, num_part, zona, particion)
                        End If
                        jj.Close()
                        ' As in every other branch, the notification thread starts after jj is
                        ' closed and regardless of which deshabilita_est branch ran.
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {account_mst, zona, particion, evento, info_1, codigo, descripcion & " - (" & usuario & ")", num_part, usuario, "", "", array_clientes_datos_c_r(0), array_clientes_datos_c_r(1), array_clientes_datos_c_r(2), Nothing})

                    End If
                Catch ex As Exception
                    Err.Clear()
                    If Not jj Is Nothing AndAlso jj.State > 0 Then jj.Close()
                    Call errors_log(ex.Message, "Servicio Eventos - Module2.6 - aperturaCID 3" & account_mst & " - " & zona & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                End Try
            End If

' Both the normal end of the method and the jump after a matched user arrive here. This is the
' only place where rs17 is closed on the normal path.
fin_apertura:
            rs17.Close()

        Catch ex As Exception
            ' Catches failures that the inner Try blocks do not cover, such as opening rs17 or
            ' closing it at fin_apertura. The recordset is closed only if its State is nonzero,
            ' and its Filter is cleared first. The reference is then released before logging.
            Err.Clear()
            If Not rs17 Is Nothing Then
                If rs17.State > 0 Then
                    rs17.Filter = ""
                    rs17.Close()
                End If
                rs17 = Nothing
            End If

            Call errors_log(ex.Message, "Servicio Eventos - Module2.6 - apertura_CID")
            ' Besides errors_log, the event code is written to eventlog_control, so a failed
            ' opening can be traced by its code.
            eventlog_control.WriteEntry("Module2.6 - apertura_CID " & codigo)
        End Try

    End Sub


End Module
