' Handles one opening event passed as a positional Object array. It classifies the opening as
' outside hours (fuera_apert), past hours (pasada_apert) or within hours, and records it. When
' entry 14 is shorter than three characters and verifica_evento accepts the codes, it first looks
' for a usuarios row of the account whose usr matches the event user through us_zn1_id, naming the
' user from that row. Otherwise a fallback names the user from entry 6. In both paths a
' deshabilita_est lookup on the event id picks temp_dat_id_m7 or hist_dat_id, then varios_apertura
' runs and a notification thread starts. The code shares dbs, idioma and thread_sms_whats with
' code declared outside this method.
Imports ADODB
Partial Module Module2_7


    ''' <summary>
    ''' Entries 0 to 10 of the array are named below. Entries 11 to 13 are passed through unchanged
    ''' to temp_dat_id_m7, and 12 and 13 also to hist_dat_id. The length of entry 14 decides whether
    ''' the user-matched path is tried, and entry 15 can stand in for the user number.
    ''' </summary>
    Private Sub apertura_CID(array_apertura_m7 As Object())

        Dim cta_central = array_apertura_m7(0) ''cuenta central
        Dim numero_cuenta = array_apertura_m7(1)
        Dim cod_reporte = array_apertura_m7(2) ''codigo reporte
        Dim num_usuario = array_apertura_m7(3)
        Dim cod_apert = array_apertura_m7(4)

        Dim fecha = array_apertura_m7(5)
        Dim user_name = array_apertura_m7(6) ''nombre
        Dim particion_texto = array_apertura_m7(7)
        Dim particion = array_apertura_m7(8)

        Dim evento_id = array_apertura_m7(9)
        Dim cod_evento_texto = array_apertura_m7(10)

        Dim rs_cta As New ADODB.Recordset
        Dim rs_eventos_deshab As ADODB.Recordset
        ' Becomes True only after the user-matched path has handed the event to temp_dat_id_m7 or
        ' hist_dat_id. Only the first Catch reads it, to decide whether the fallback path may
        ' still run.
        Dim evento_registrado As Boolean = False
        ' This array has four slots. Slots 0 to 2 are set to empty text and never changed, and
        ' they fill slots 11 to 13 of every notification array below, so those slots are always
        ' empty here.
        Dim data_user(3) As String
        data_user(0) = ""
        data_user(1) = ""
        data_user(2) = ""


        Try
            ' Val returns 0 for empty or non-numeric text as well as for "0". For example,
            ' num_usuario "" with entry 15 equal to 7 gives a user number of 7, which later shows
            ' in labels as "name - (7)".
            If Val(num_usuario) = 0 And array_apertura_m7(15) > 0 Then

                num_usuario = array_apertura_m7(15)

            End If


            ' rs_cta is closed at fin_apertura on a normal exit and by the outer Catch on failure,
            ' so every path out of the method closes it.
            rs_cta = New ADODB.Recordset
            ' Single quotes are doubled so a value such as ab'c stays inside the SQL literal.
            ' Appending "" turns Nothing into empty text before Replace.
            rs_cta.Open("select * from usuarios where cuenta_mst = '" & Replace(cta_central & "", "'", "''") & "' and num_part = '" & Replace(numero_cuenta & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            Try

                ' Len of Nothing is 0, so a missing entry 14 passes this test. For example, "ab"
                ' passes, while "abc" skips the user search and goes straight to the fallback
                ' path.
                If Len(array_apertura_m7(14)) < 3 Then
                    ' If verifica_evento rejects the report and opening codes, the loop is skipped
                    ' and the event is handled by the fallback path with the user name from entry
                    ' 6.
                    If verifica_evento(cod_reporte, cod_apert) Then
                        ' Only the first row that us_zn1_id accepts is used, because the GoTo
                        ' below leaves the loop. If no row matches, the loop ends at EOF and
                        ' control falls through to the fallback path.
                        Do While rs_cta.EOF = False

                            ' A null usr field turns into empty text through ToString, and CInt of
                            ' empty text throws. The Catch below then logs the error, and the
                            ' fallback handles the event because nothing was recorded yet.
                            If us_zn1_id(CInt(rs_cta("usr").Value.ToString), num_usuario) = True Then

                                ' The checks run in a fixed order: outside hours first, then past
                                ' hours, then within hours. If fuera_apert and pasada_apert would
                                ' both return True, the outside-hours branch wins.
                                If fuera_apert(cta_central, numero_cuenta) Then ''fuera de apertura

                                    rs_eventos_deshab = New ADODB.Recordset

                                    ' Uses the same quote doubling as the usuarios query. No
                                    ' matching row (EOF) means this event id is not disabled, so
                                    ' the event goes to temp_dat_id_m7. A matching row sends it
                                    ' straight to hist_dat_id instead.
                                    rs_eventos_deshab.Open("select * from deshabilita_est where numero = '" & Replace(evento_id & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                                    If rs_eventos_deshab.EOF = True Then ''si el codigo cid no esta deshabilitado

                                        ' Any idioma value other than "English" selects the
                                        ' Spanish texts.
                                        If idioma = "English" Then
                                            ' In this branch slot 4 holds the literal "2" where
                                            ' other branches pass fecha, and the status slot holds
                                            ' "O". Slot 5 joins the codes, so a report code R1
                                            ' with event text T gives "R1 - (T)".
                                            Call temp_dat_id_m7(New String() {cta_central, particion_texto, particion, "OPENING AFTER HOURS", "2", cod_reporte & " - (" & cod_evento_texto & ")", rs_cta("nombre").Value.ToString & " - (" & num_usuario & ")", numero_cuenta, evento_id, "O", array_apertura_m7(11), array_apertura_m7(12), array_apertura_m7(13), "", Nothing})
                                        Else
                                            Call temp_dat_id_m7(New String() {cta_central, particion_texto, particion, "APERTURA FUERA DE HORARIO", "2", cod_reporte & " - (" & cod_evento_texto & ")", rs_cta("nombre").Value.ToString & " - (" & num_usuario & ")", numero_cuenta, evento_id, "O", array_apertura_m7(11), array_apertura_m7(12), array_apertura_m7(13), "", Nothing})
                                        End If


                                        ' The flag is set only after temp_dat_id_m7 returns. If
                                        ' that call throws, the flag stays False and the fallback
                                        ' path runs after the error is logged.
                                        evento_registrado = True
                                        ' varios_apertura is called in both the not-disabled and
                                        ' disabled branches, with the same account and partition
                                        ' arguments.
                                        If varios_apertura(cta_central, numero_cuenta, particion_texto, particion) Then


                                        End If

                                    Else


                                        If idioma = "English" Then
                                            ' Writes straight to history, with the current local
                                            ' time as HH:mm:ss (24-hour clock) and the date as
                                            ' two-digit day/two-digit month/four-digit year. The
                                            ' attached note states automatic dispatch with no
                                            ' procedure selected.
                                            Call hist_dat_id({cta_central, numero_cuenta, cod_reporte, "OPENING AFTER HOURS", "2", rs_cta("nombre").Value.ToString & " - (" & num_usuario & ")", particion_texto, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", array_apertura_m7(12), array_apertura_m7(13), Nothing})

                                        Else
                                            Call hist_dat_id({cta_central, numero_cuenta, cod_reporte, "APERTURA FUERA DE HORARIO", "2", rs_cta("nombre").Value.ToString & " - (" & num_usuario & ")", particion_texto, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", array_apertura_m7(12), array_apertura_m7(13), Nothing})


                                        End If


                                        evento_registrado = True
                                        Call varios_apertura(cta_central, numero_cuenta, particion_texto, particion)


                                    End If

                                    ' The lookup recordset is closed before the notification is
                                    ' built, so a failure below finds it already closed, and the
                                    ' State test in the Catch skips a second Close.
                                    rs_eventos_deshab.Close()


                                    If idioma = "English" Then
                                        ' The array has 15 slots (0 to 14); slot 14 is left as
                                        ' Nothing. Slots 9 and 10 are empty text, and slot 8
                                        ' carries the user number alone, apart from the combined
                                        ' name label in slot 6.
                                        Dim data_msg(14) As String

                                        data_msg(0) = cta_central
                                        data_msg(1) = particion_texto
                                        data_msg(2) = particion
                                        data_msg(3) = "OPENING AFTER HOURS"
                                        data_msg(4) = "2"
                                        data_msg(5) = cod_reporte
                                        data_msg(6) = rs_cta("nombre").Value.ToString & " - (" & num_usuario & ")"
                                        data_msg(7) = numero_cuenta
                                        data_msg(8) = num_usuario
                                        data_msg(9) = ""
                                        data_msg(10) = ""
                                        data_msg(11) = data_user(0)
                                        data_msg(12) = data_user(1)
                                        data_msg(13) = data_user(2)


                                        ' The thread is started and never joined, so this method
                                        ' returns without waiting for the notification. Each
                                        ' notification replaces the reference held in
                                        ' thread_sms_whats.
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(data_msg)

                                    Else
                                        Dim data_msg2(14) As String

                                        data_msg2(0) = cta_central
                                        data_msg2(1) = particion_texto
                                        data_msg2(2) = particion
                                        data_msg2(3) = "APERTURA FUERA DE HORARIO"
                                        data_msg2(4) = "2"
                                        data_msg2(5) = cod_reporte
                                        data_msg2(6) = rs_cta("nombre").Value.ToString & " - (" & num_usuario & ")"
                                        data_msg2(7) = numero_cuenta
                                        data_msg2(8) = num_usuario
                                        data_msg2(9) = ""
                                        data_msg2(10) = ""
                                        data_msg2(11) = data_user(0)
                                        data_msg2(12) = data_user(1)
                                        data_msg2(13) = data_user(2)


                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(data_msg2)

                                    End If




                                ElseIf pasada_apert(cta_central, numero_cuenta) Then

                                    ' In this past-hours branch, slot 4 of the temp and history
                                    ' arrays carries fecha. The notification arrays built below
                                    ' still carry the literal "2" in slot 4.
                                    rs_eventos_deshab = New ADODB.Recordset

                                    rs_eventos_deshab.Open("select * from deshabilita_est where numero = '" & Replace(evento_id & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                                    If rs_eventos_deshab.EOF = True Then ''si el codigo cid no esta deshabilitado

                                        If idioma = "English" Then
                                            Call temp_dat_id_m7(New String() {cta_central, particion_texto, particion, "OPENING HOURS LAST", fecha, cod_reporte & " - (" & cod_evento_texto & ")", rs_cta("nombre").Value.ToString & " - (" & num_usuario & ")", numero_cuenta, evento_id, "O", array_apertura_m7(11), array_apertura_m7(12), array_apertura_m7(13), "", Nothing})
                                        Else
                                            Call temp_dat_id_m7(New String() {cta_central, particion_texto, particion, "APERTURA PASADA DE HORARIO", fecha, cod_reporte & " - (" & cod_evento_texto & ")", rs_cta("nombre").Value.ToString & " - (" & num_usuario & ")", numero_cuenta, evento_id, "O", array_apertura_m7(11), array_apertura_m7(12), array_apertura_m7(13), "", Nothing})
                                        End If

                                        evento_registrado = True
                                        If varios_apertura(cta_central, numero_cuenta, particion_texto, particion) Then


                                        End If

                                    Else
                                        If idioma = "English" Then
                                            Call hist_dat_id({cta_central, numero_cuenta, cod_reporte, "OPENING HOURS LAST", fecha, rs_cta("nombre").Value.ToString & " - (" & num_usuario & ")", particion_texto, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", array_apertura_m7(12), array_apertura_m7(13), Nothing})

                                        Else
                                            Call hist_dat_id({cta_central, numero_cuenta, cod_reporte, "APERTURA PASADA DE HORARIO", fecha, rs_cta("nombre").Value.ToString & " - (" & num_usuario & ")", particion_texto, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", array_apertura_m7(12), array_apertura_m7(13), Nothing})


                                        End If


                                        evento_registrado = True
                                        Call varios_apertura(cta_central, numero_cuenta, particion_texto, particion)

                                    End If

                                    rs_eventos_deshab.Close()

                                    If idioma = "English" Then
                                        Dim data_msg(14) As String

                                        data_msg(0) = cta_central
                                        data_msg(1) = particion_texto
                                        data_msg(2) = particion
                                        data_msg(3) = "OPENING HOURS LAST"
                                        ' Here the notification carries "2" rather than fecha,
                                        ' matching the outside-hours branch.
                                        data_msg(4) = "2"
                                        data_msg(5) = cod_reporte
                                        data_msg(6) = rs_cta("nombre").Value.ToString & " - (" & num_usuario & ")"
                                        data_msg(7) = numero_cuenta
                                        data_msg(8) = num_usuario
                                        data_msg(9) = ""
                                        data_msg(10) = ""
                                        data_msg(11) = data_user(0)
                                        data_msg(12) = data_user(1)
                                        data_msg(13) = data_user(2)


                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(data_msg)
                                    Else

                                        Dim data_msg2(14) As String

                                        data_msg2(0) = cta_central
                                        data_msg2(1) = particion_texto
                                        data_msg2(2) = particion
                                        data_msg2(3) = "APERTURA PASADA DE HORARIO"
                                        data_msg2(4) = "2"
                                        data_msg2(5) = cod_reporte
                                        data_msg2(6) = rs_cta("nombre").Value.ToString & " - (" & num_usuario & ")"
                                        data_msg2(7) = numero_cuenta
                                        data_msg2(8) = num_usuario
                                        data_msg2(9) = ""
                                        data_msg2(10) = ""
                                        data_msg2(11) = data_user(0)
                                        data_msg2(12) = data_user(1)
                                        data_msg2(13) = data_user(2)


                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(data_msg2)

                                    End If


                                Else '' en apertura

                                    ' Within hours, cod_apert itself is the event description, so
                                    ' the temp call and the notification below do not depend on
                                    ' idioma. Only the history note text changes with the
                                    ' language.
                                    rs_eventos_deshab = New ADODB.Recordset

                                    rs_eventos_deshab.Open("select * from deshabilita_est where numero = '" & Replace(evento_id & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                                    If rs_eventos_deshab.EOF = True Then ''si el codigo cid no esta deshabilitado

                                        Call temp_dat_id_m7(New String() {cta_central, particion_texto, particion, cod_apert, fecha, cod_reporte & " - (" & cod_evento_texto & ")", rs_cta("nombre").Value.ToString & " - (" & num_usuario & ")", numero_cuenta, evento_id, "O", array_apertura_m7(11), array_apertura_m7(12), array_apertura_m7(13), "", Nothing})


                                        evento_registrado = True
                                        If varios_apertura(cta_central, numero_cuenta, particion_texto, particion) Then


                                        End If

                                    Else


                                        If idioma = "English" Then
                                            Call hist_dat_id({cta_central, numero_cuenta, cod_reporte, cod_apert, fecha, rs_cta("nombre").Value.ToString & " - (" & num_usuario & ")", particion_texto, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", array_apertura_m7(12), array_apertura_m7(13), Nothing})

                                        Else
                                            Call hist_dat_id({cta_central, numero_cuenta, cod_reporte, cod_apert, fecha, rs_cta("nombre").Value.ToString & " - (" & num_usuario & ")", particion_texto, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", array_apertura_m7(12), array_apertura_m7(13), Nothing})


                                        End If

                                        evento_registrado = True
                                        Call varios_apertura(cta_central, numero_cuenta, particion_texto, particion)

                                    End If

                                    rs_eventos_deshab.Close()

                                    ' A single notification array serves both languages here, with
                                    ' cod_apert and fecha in slots 3 and 4.
                                    Dim data_msg(14) As String

                                    data_msg(0) = cta_central
                                    data_msg(1) = particion_texto
                                    data_msg(2) = particion
                                    data_msg(3) = cod_apert
                                    data_msg(4) = fecha
                                    data_msg(5) = cod_reporte
                                    data_msg(6) = rs_cta("nombre").Value.ToString & " - (" & num_usuario & ")"
                                    data_msg(7) = numero_cuenta
                                    data_msg(8) = num_usuario
                                    data_msg(9) = ""
                                    data_msg(10) = ""
                                    data_msg(11) = data_user(0)
                                    data_msg(12) = data_user(1)
                                    data_msg(13) = data_user(2)


                                    thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(data_msg)


                                End If

                                ' Jumping to the label skips any remaining usuarios rows and the
                                ' whole fallback path. rs_cta is then closed there.
                                GoTo fin_apertura
                            End If
                            ' Reached only for rows that us_zn1_id rejects.
                            rs_cta.MoveNext()
                        Loop
                    End If
                End If


            Catch ex As Exception
                ' Swallows the error so the fallback path below still runs for this event, unless
                ' the matched user's event was already recorded.
                Err.Clear()
                ' State greater than 0 means the recordset is open. The test also covers a failure
                ' thrown before the first lookup, when rs_eventos_deshab is still Nothing.
                If Not rs_eventos_deshab Is Nothing AndAlso rs_eventos_deshab.State > 0 Then rs_eventos_deshab.Close()

                ' The tag number (1, 2 or 3) in the log text tells which of the three handlers
                ' caught the error. The account value follows the tag with no separator.
                Call errors_log(ex.Message, "Servicio Eventos - Module2.7 - aperturaCID 1" & cta_central & " - " & particion_texto & " num_part: " & numero_cuenta & " codigo: " & cod_reporte & " particion:" & particion & " descrip: " & user_name)
                If evento_registrado Then GoTo fin_apertura
            End Try


            ' Fallback path. It runs when array entry 14 is three or more characters long, when
            ' verifica_evento rejects the codes, when no usuarios row matches, or when the block
            ' above threw before recording the event. It names the user from array entry 6 instead
            ' of the usuarios table.
            If fuera_apert(cta_central, numero_cuenta) Then ''fuera de apertura

                ' Each fallback branch has its own Try, so an error is logged with its own tag and
                ' control still reaches fin_apertura to close rs_cta.
                Try

                    rs_eventos_deshab = New ADODB.Recordset

                    rs_eventos_deshab.Open("select * from deshabilita_est where numero = '" & Replace(evento_id & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    If rs_eventos_deshab.EOF = True Then ''si el codigo cid no esta deshabilitado

                        If idioma = "English" Then
                            ' The name label here comes from entry 6 rather than the usuarios
                            ' table. For example, user_name X with user number 7 gives "X - (7)".
                            Call temp_dat_id_m7(New String() {cta_central, particion_texto, particion, "OPENING AFTER HOURS", "2", cod_reporte & " - (" & cod_evento_texto & ")", user_name & " - (" & num_usuario & ")", numero_cuenta, evento_id, "O", array_apertura_m7(11), array_apertura_m7(12), array_apertura_m7(13), "", Nothing})
                        Else
                            Call temp_dat_id_m7(New String() {cta_central, particion_texto, particion, "APERTURA FUERA DE HORARIO", "2", cod_reporte & " - (" & cod_evento_texto & ")", user_name & " - (" & num_usuario & ")", numero_cuenta, evento_id, "O", array_apertura_m7(11), array_apertura_m7(12), array_apertura_m7(13), "", Nothing})
                        End If


                        ' evento_registrado is not set on this path, because nothing after it
                        ' reads the flag.
                        If varios_apertura(cta_central, numero_cuenta, particion_texto, particion) Then


                        End If

                    Else

                        If idioma = "English" Then
                            ' The history row uses the same time and date formats and the same
                            ' automatic-dispatch note as the user-matched path.
                            Call hist_dat_id({cta_central, numero_cuenta, cod_reporte, "OPENING AFTER HOURS", "2", user_name & " - (" & num_usuario & ")", particion_texto, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", array_apertura_m7(12), array_apertura_m7(13), Nothing})

                        Else
                            Call hist_dat_id({cta_central, numero_cuenta, cod_reporte, "APERTURA FUERA DE HORARIO", "2", user_name & " - (" & num_usuario & ")", particion_texto, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", array_apertura_m7(12), array_apertura_m7(13), Nothing})


                        End If

                        Call varios_apertura(cta_central, numero_cuenta, particion_texto, particion)

                    End If

                    ' Closed before the notification thread starts, matching the user-matched
                    ' branches.
                    rs_eventos_deshab.Close()

                    If idioma = "English" Then
                        Dim data_msg(14) As String

                        data_msg(0) = cta_central
                        data_msg(1) = particion_texto
                        data_msg(2) = particion
                        data_msg(3) = "OPENING AFTER HOURS"
                        data_msg(4) = "2"
                        data_msg(5) = cod_reporte
                        ' Slot 6 uses the entry 6 name, so the notification label matches the one
                        ' given to temp_dat_id_m7 or hist_dat_id above.
                        data_msg(6) = user_name & " - (" & num_usuario & ")"
                        data_msg(7) = numero_cuenta
                        data_msg(8) = num_usuario
                        data_msg(9) = ""
                        data_msg(10) = ""
                        data_msg(11) = data_user(0)
                        data_msg(12) = data_user(1)
                        data_msg(13) = data_user(2)


                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        ' As in the other branches, the thread runs independently and its
                        ' reference replaces the previous one in thread_sms_whats.
                        thread_sms_whats.Start(data_msg)
                    Else

                        Dim data_msg2(14) As String

                        data_msg2(0) = cta_central
                        data_msg2(1) = particion_texto
                        data_msg2(2) = particion
                        data_msg2(3) = "APERTURA FUERA DE HORARIO"
                        data_msg2(4) = "2"
                        data_msg2(5) = cod_reporte
                        data_msg2(6) = user_name & " - (" & num_usuario & ")"
                        data_msg2(7) = numero_cuenta
                        data_msg2(8) = num_usuario
                        data_msg2(9) = ""
                        data_msg2(10) = ""
                        data_msg2(11) = data_user(0)
                        data_msg2(12) = data_user(1)
                        data_msg2(13) = data_user(2)


                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(data_msg2)

                    End If

                Catch ex As Exception
                    Err.Clear()
                    If Not rs_eventos_deshab Is Nothing AndAlso rs_eventos_deshab.State > 0 Then rs_eventos_deshab.Close()
                    ' Logs under tag 2, the outside-hours fallback. The error is not rethrown, so
                    ' fin_apertura still runs.
                    Call errors_log(ex.Message, "Servicio Eventos - Module2.7 - aperturaCID 2" & cta_central & " - " & particion_texto & " num_part: " & numero_cuenta & " codigo: " & cod_reporte & " particion:" & particion & " descrip: " & user_name)
                End Try


            Else

                Try

                    ' Reached only when fuera_apert returned False, so past-hours handling never
                    ' overrides an outside-hours result.
                    If pasada_apert(cta_central, numero_cuenta) Then

                        rs_eventos_deshab = New ADODB.Recordset

                        rs_eventos_deshab.Open("select * from deshabilita_est where numero = '" & Replace(evento_id & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                        If rs_eventos_deshab.EOF = True Then ''si el codigo cid no esta deshabilitado


                            If idioma = "English" Then
                                ' Slot 4 carries fecha, as in the user-matched past-hours branch.
                                Call temp_dat_id_m7(New String() {cta_central, particion_texto, particion, "OPENING HOURS LAST", fecha, cod_reporte & " - (" & cod_evento_texto & ")", user_name & " - (" & num_usuario & ")", numero_cuenta, evento_id, "O", array_apertura_m7(11), array_apertura_m7(12), array_apertura_m7(13), "", Nothing})
                            Else
                                Call temp_dat_id_m7(New String() {cta_central, particion_texto, particion, "APERTURA PASADA DE HORARIO", fecha, cod_reporte & " - (" & cod_evento_texto & ")", user_name & " - (" & num_usuario & ")", numero_cuenta, evento_id, "O", array_apertura_m7(11), array_apertura_m7(12), array_apertura_m7(13), "", Nothing})
                            End If

                            If varios_apertura(cta_central, numero_cuenta, particion_texto, particion) Then


                            End If

                        Else

                            If idioma = "English" Then
                                ' The past-hours history row keeps fecha in slot 4 and adds the
                                ' current local time and date in slots 8 and 9.
                                Call hist_dat_id({cta_central, numero_cuenta, cod_reporte, "OPENING HOURS LAST", fecha, user_name & " - (" & num_usuario & ")", particion_texto, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", array_apertura_m7(12), array_apertura_m7(13), Nothing})

                            Else
                                Call hist_dat_id({cta_central, numero_cuenta, cod_reporte, "APERTURA PASADA DE HORARIO", fecha, user_name & " - (" & num_usuario & ")", particion_texto, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", array_apertura_m7(12), array_apertura_m7(13), Nothing})

                            End If


                            Call varios_apertura(cta_central, numero_cuenta, particion_texto, particion)

                        End If

                        rs_eventos_deshab.Close()

                        If idioma = "English" Then
                            Dim data_msg(14) As String

                            data_msg(0) = cta_central
                            data_msg(1) = particion_texto
                            data_msg(2) = particion
                            data_msg(3) = "OPENING HOURS LAST"
                            ' In this fallback past-hours notification, slot 4 carries fecha,
                            ' unlike the user-matched past-hours notification, which carries "2".
                            data_msg(4) = fecha
                            data_msg(5) = cod_reporte
                            data_msg(6) = user_name & " - (" & num_usuario & ")"
                            data_msg(7) = numero_cuenta
                            data_msg(8) = num_usuario
                            data_msg(9) = ""
                            data_msg(10) = ""
                            data_msg(11) = data_user(0)
                            data_msg(12) = data_user(1)
                            data_msg(13) = data_user(2)


                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(data_msg)
                        Else
                            Dim data_msg2(14) As String

                            data_msg2(0) = cta_central
                            data_msg2(1) = particion_texto
                            data_msg2(2) = particion
                            data_msg2(3) = "APERTURA PASADA DE HORARIO"
                            data_msg2(4) = fecha
                            data_msg2(5) = cod_reporte
                            data_msg2(6) = user_name & " - (" & num_usuario & ")"
                            data_msg2(7) = numero_cuenta
                            data_msg2(8) = num_usuario
                            data_msg2(9) = ""
                            data_msg2(10) = ""
                            data_msg2(11) = data_user(0)
                            data_msg2(12) = data_user(1)
                            data_msg2(13) = data_user(2)


                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(data_msg2)
                        End If

                    Else

                        ' Within-hours fallback: neither fuera_apert nor pasada_apert returned
                        ' True.
                        rs_eventos_deshab = New ADODB.Recordset

                        rs_eventos_deshab.Open("select * from deshabilita_est where numero = '" & Replace(evento_id & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                        If rs_eventos_deshab.EOF = True Then ''si el codigo cid no esta deshabilitado


                            ' Same layout as the user-matched within-hours call, except that the
                            ' name label comes from entry 6.
                            Call temp_dat_id_m7(New String() {cta_central, particion_texto, particion, cod_apert, fecha, cod_reporte & " - (" & cod_evento_texto & ")", user_name & " - (" & num_usuario & ")", numero_cuenta, evento_id, "O", array_apertura_m7(11), array_apertura_m7(12), array_apertura_m7(13), "", Nothing})


                            If varios_apertura(cta_central, numero_cuenta, particion_texto, particion) Then


                            End If

                        Else


                            If idioma = "English" Then
                                ' Only the note text differs between the two languages; cod_apert
                                ' serves as the description in both.
                                Call hist_dat_id({cta_central, numero_cuenta, cod_reporte, cod_apert, fecha, user_name & " - (" & num_usuario & ")", particion_texto, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", array_apertura_m7(12), array_apertura_m7(13), Nothing})

                            Else
                                Call hist_dat_id({cta_central, numero_cuenta, cod_reporte, cod_apert, fecha, user_name & " - (" & num_usuario & ")", particion_texto, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", array_apertura_m7(12), array_apertura_m7(13), Nothing})


                            End If

                            Call varios_apertura(cta_central, numero_cuenta, particion_texto, particion)

                        End If

                        rs_eventos_deshab.Close()

                        ' A single array serves both languages because slots 3 and 4 hold
                        ' cod_apert and fecha, not translated labels.
                        Dim data_msg(14) As String

                        data_msg(0) = cta_central
                        data_msg(1) = particion_texto
                        data_msg(2) = particion
                        data_msg(3) = cod_apert
                        data_msg(4) = fecha
                        data_msg(5) = cod_reporte
                        data_msg(6) = user_name & " - (" & num_usuario & ")"
                        data_msg(7) = numero_cuenta
                        data_msg(8) = num_usuario
                        data_msg(9) = ""
                        data_msg(10) = ""
                        data_msg(11) = data_user(0)
                        data_msg(12) = data_user(1)
                        data_msg(13) = data_user(2)


                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(data_msg)


                    End If

                Catch ex As Exception
                    Err.Clear()
                    If Not rs_eventos_deshab Is Nothing AndAlso rs_eventos_deshab.State > 0 Then rs_eventos_deshab.Close()
                    ' Logs under tag 3, which covers both the past-hours and within-hours fallback
                    ' branches.
                    Call errors_log(ex.Message, "Servicio Eventos - Module2.7 - aperturaCID 3" & cta_central & " - " & particion_texto & " num_part: " & numero_cuenta & " codigo: " & cod_reporte & " particion:" & particion & " descrip: " & user_name)
                End Try

            End If

' Reached after a matched user's event is recorded, after a logged failure that followed
' recording, or at the end of the fallback path. If Close throws here, the outer Catch handles it.
fin_apertura:
            rs_cta.Close()

        Catch ex As Exception
            ' The outer Catch handles failures outside the inner handlers, such as opening the
            ' usuarios query or closing rs_cta.
            Err.Clear()

            If Not rs_cta Is Nothing Then
                If rs_cta.State > 0 Then
                    ' The Filter is cleared before Close, and the reference is then dropped so the
                    ' recordset is not reused.
                    rs_cta.Filter = ""
                    rs_cta.Close()
                End If
                rs_cta = Nothing
            End If
            ' The error text goes to errors_log without the account details that the inner
            ' handlers add.
            Call errors_log(ex.Message, "Servicio Eventos - Module2.7 - apertura_CID")
            ' The system event log entry records only the method name and the report code, not the
            ' error message.
            Call eventlog_control.WriteEntry("Module2.7 - apertura_CID " & cod_reporte)
        End Try
    End Sub
End Module
