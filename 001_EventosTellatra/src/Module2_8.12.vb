Partial Module Module2_8
    ''' <summary>
    ''' Classifies a premises-opening event and records it once, preferring the name of the first
    ''' user with access to the zone over the event's own description. When the schedule value is
    ''' shorter than three characters and verifica_evento accepts the event, the account's users are
    ''' scanned and the first one passing us_zn1_id supplies the text, after which GoTo cerrar_rs
    ''' skips the fallback. Otherwise the fallback repeats the same three-way choice using
    ''' descripcion_m8. Each path asks fuera_apert first, then pasada_apert, passes the entry to
    ''' hist_dat_id_m8, runs varios_apertura and starts verifica_group_sms_mail_notify on the shared
    ''' thread_sms_whats field.
    ''' </summary>
    Friend Sub apertura_NT(array_apertura_m8_nt_m8_m8 As Object())

        ' Positions are fixed by the caller: 0 account, 1 partition, 2 event code, 3 zone, 4 event
        ' type, 5 subsystem, 6 description, 13 schedule, 14 reg_limit_spam. These reads sit before
        ' the outer Try, so an array shorter than fifteen throws IndexOutOfRangeException to the
        ' caller instead of being logged.
        Dim cuenta_mst_m8 = array_apertura_m8_nt_m8_m8(0)
        Dim num_part_m8 = array_apertura_m8_nt_m8_m8(1)
        Dim cod_evento_m8 = array_apertura_m8_nt_m8_m8(2)
        Dim zona_m8 = array_apertura_m8_nt_m8_m8(3)
        Dim tipo_evento_m8 = array_apertura_m8_nt_m8_m8(4)
        Dim num_subsist_m8 = array_apertura_m8_nt_m8_m8(5)
        Dim descripcion_m8 = array_apertura_m8_nt_m8_m8(6)
        Dim tec_acc_m8 = array_apertura_m8_nt_m8_m8(7)
        Dim key_tecn_m8 = array_apertura_m8_nt_m8_m8(8)
        Dim linea_pst_m8 = array_apertura_m8_nt_m8_m8(9)
        Dim descs_divisiones_m8 = array_apertura_m8_nt_m8_m8(10)
        Dim email_m8 = array_apertura_m8_nt_m8_m8(11)
        Dim sms_m8 = array_apertura_m8_nt_m8_m8(12)
        Dim horario_m8 = array_apertura_m8_nt_m8_m8(13)
        Dim reg_limit_spam = array_apertura_m8_nt_m8_m8(14)

        ' Holds the users of the account and partition. The query doubles single quotes in both
        ' values, so A'1 is sent as A''1, and Convert.ToString turns Nothing into an empty string.
        Dim objrecordset As New ADODB.Recordset
        Dim registrado_ap_nt_m8 As Boolean = False

        ' arr has four slots (0 to 3). Only slots 0 to 2 are set to empty strings, and they fill
        ' positions 11 to 13 of every notification array built below.
        Dim arr(3) As String
        arr(0) = "" : arr(1) = "" : arr(2) = ""

        Try

            ' Val yields 0 for "0", "" or text that starts with a letter, while "007" gives 7.
            ' With zone "0" and reg_limit_spam 12, the zone becomes 12 and that value appears in
            ' every description and notification. And evaluates both sides.
            If Val(zona_m8) = 0 And reg_limit_spam > 0 Then
                zona_m8 = reg_limit_spam
            End If

            ' para usuario dispositivos fuera de horario etc
            objrecordset.Open("select * from usuarios where cuenta_mst = '" & Replace(Convert.ToString(cuenta_mst_m8), "'", "''") & "' and num_part = '" & Replace(Convert.ToString(num_part_m8), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' Errors in the per-user scan are logged and, unless a user's history entry was
            ' already written, execution then continues into the fallback block below.
            Try

                ' Len of Nothing is 0, so a missing or short schedule such as "" enters the scan.
                ' A value such as "08:00-18:00" (length 11) goes straight to the fallback.
                If Len(horario_m8) < 3 Then
                    If verifica_evento(cod_evento_m8, tipo_evento_m8) = True Then
                        ' para enviar sms al, o los usuarios que tengan acceso al dispositivo y zona.
                        While objrecordset.EOF = False
                            ' Only users whose usr field us_zn1_id accepts for the possibly
                            ' replaced zone count. The description joins nombre and zone, so
                            ' nombre "Recepción" with zone 4 gives "Recepción - (4)".
                            If us_zn1_id(objrecordset.Fields("usr").Value.ToString,
                                         zona_m8) = True Then

                                ' fuera_apert is tested before pasada_apert, so an opening that
                                ' both would flag is recorded as after hours with subsystem "2"
                                ' rather than num_subsist_m8.
                                If fuera_apert(cuenta_mst_m8, num_part_m8) = True Then

                                    ' Only the label and dispatch text depend on idioma. Any value
                                    ' other than exactly "English" selects the Spanish texts.
                                    If idioma = "English" Then
                                        ' Time and date come from two separate reads of Now,
                                        ' converted to UTC and back to local. "HH" is 24-hour and
                                        ' zero-padded, so a quarter past nine at night gives
                                        ' 21:15:00, and the date is written day first.
                                        hist_dat_id_m8(cuenta_mst_m8, num_part_m8, cod_evento_m8,
                                    "OPENING AFTER HOURS", "2", objrecordset.Fields("nombre").Value.ToString & " - (" & zona_m8 & ")" _
                                      , tec_acc_m8, key_tecn_m8, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"),
                                      Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event",
                                 email_m8, sms_m8, Nothing)

                                    Else

                                        hist_dat_id_m8(cuenta_mst_m8, num_part_m8, cod_evento_m8,
                                   "APERTURA FUERA DE HORARIO", "2", objrecordset.Fields("nombre").Value.ToString & " - (" & zona_m8 & ")" _
                                     , tec_acc_m8, key_tecn_m8, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"),
                                     Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado",
                                email_m8, sms_m8, Nothing)

                                    End If
                                    registrado_ap_nt_m8 = True

                                    ' Every branch keeps the same order: history entry, then
                                    ' varios_apertura, then the notification thread.
                                    varios_apertura(cuenta_mst_m8, num_part_m8, tec_acc_m8, key_tecn_m8)

                                    If idioma = "English" Then

                                        ' para la app
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        ' The thread gets fifteen strings: account, tec_acc,
                                        ' key_tecn, label, subsystem, event code, description,
                                        ' partition, zone, two empty strings, arr(0) to arr(2) and
                                        ' Nothing. They are read from the current record before
                                        ' the recordset closes, and the method never waits for the
                                        ' thread.
                                        thread_sms_whats.Start(New String() {cuenta_mst_m8, tec_acc_m8, key_tecn_m8, "OPENING AFTER HOURS", "2",
                                         cod_evento_m8, objrecordset.Fields("nombre").Value.ToString & " - (" & zona_m8 & ")", num_part_m8, zona_m8, "", "", arr(0), arr(1), arr(2), Nothing})

                                    Else

                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {cuenta_mst_m8, tec_acc_m8, key_tecn_m8, "APERTURA FUERA DE HORARIO", "2",
                         cod_evento_m8, objrecordset.Fields("nombre").Value.ToString & " - (" & zona_m8 & ")", num_part_m8, zona_m8, "", "", arr(0), arr(1), arr(2), Nothing})

                                    End If

                                Else
                                    ' Reached only when fuera_apert is false. Late openings keep
                                    ' num_subsist_m8 instead of the fixed "2".
                                    If pasada_apert(cuenta_mst_m8, num_part_m8) = True Then

                                        If idioma = "English" Then
                                            hist_dat_id_m8(cuenta_mst_m8, num_part_m8, cod_evento_m8,
                                      "OPENING HOURS LAST", num_subsist_m8, objrecordset.Fields("nombre").Value.ToString & " - (" & zona_m8 & ")" _
                                        , tec_acc_m8, key_tecn_m8, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"),
                                        Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event",
                                   email_m8, sms_m8, Nothing)


                                        Else

                                            hist_dat_id_m8(cuenta_mst_m8, num_part_m8, cod_evento_m8,
                                     "APERTURA PASADA DE HORARIO", num_subsist_m8, objrecordset.Fields("nombre").Value.ToString & " - (" & zona_m8 & ")" _
                                       , tec_acc_m8, key_tecn_m8, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"),
                                       Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado",
                                  email_m8, sms_m8, Nothing)

                                        End If
                                        registrado_ap_nt_m8 = True

                                        varios_apertura(cuenta_mst_m8, num_part_m8, tec_acc_m8, key_tecn_m8)

                                        If idioma = "English" Then
                                            ' para la app
                                            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                            thread_sms_whats.Start(New String() {cuenta_mst_m8, tec_acc_m8, key_tecn_m8, "OPENING HOURS LAST", num_subsist_m8,
                         cod_evento_m8, objrecordset.Fields("nombre").Value.ToString & " - (" & zona_m8 & ")", num_part_m8, zona_m8, "", "", arr(0), arr(1), arr(2), Nothing})

                                        Else

                                            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                            thread_sms_whats.Start(New String() {cuenta_mst_m8, tec_acc_m8, key_tecn_m8, "APERTURA PASADA DE HORARIO", num_subsist_m8,
                         cod_evento_m8, objrecordset.Fields("nombre").Value.ToString & " - (" & zona_m8 & ")", num_part_m8, zona_m8, "", "", arr(0), arr(1), arr(2), Nothing})

                                        End If

                                    Else

                                        ' For a normal opening the label is tipo_evento_m8 in both
                                        ' languages, so only the dispatch text differs. That is
                                        ' why a single notification call after this If serves both
                                        ' languages.
                                        If idioma = "English" Then

                                            hist_dat_id_m8(cuenta_mst_m8, num_part_m8, cod_evento_m8,
                                          tipo_evento_m8, num_subsist_m8, objrecordset.Fields("nombre").Value.ToString & " - (" & zona_m8 & ")" _
                                            , tec_acc_m8, key_tecn_m8, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"),
                                            Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event",
                                       email_m8, sms_m8, Nothing)

                                        Else

                                            hist_dat_id_m8(cuenta_mst_m8, num_part_m8, cod_evento_m8,
                                          tipo_evento_m8, num_subsist_m8, objrecordset.Fields("nombre").Value.ToString & " - (" & zona_m8 & ")" _
                                            , tec_acc_m8, key_tecn_m8, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"),
                                            Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado",
                                       email_m8, sms_m8, Nothing)
                                        End If
                                        registrado_ap_nt_m8 = True

                                        varios_apertura(cuenta_mst_m8, num_part_m8, tec_acc_m8, key_tecn_m8)

                                        ' para la app
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {cuenta_mst_m8, tec_acc_m8, key_tecn_m8, tipo_evento_m8, num_subsist_m8,
                         cod_evento_m8, objrecordset.Fields("nombre").Value.ToString & " - (" & zona_m8 & ")", num_part_m8, zona_m8, "", "", arr(0), arr(1), arr(2), Nothing})

                                    End If
                                End If
                                ' Leaves the scan at the first matching user and jumps past the
                                ' fallback Try to closing the recordset, so the fallback does not
                                ' record the same event again.
                                GoTo cerrar_rs
                            End If
                            ' Advanced only for users who fail us_zn1_id. If none match, EOF ends
                            ' the loop and control falls into the fallback block.
                            objrecordset.MoveNext()
                        End While
                    End If
                End If

            Catch ex As Exception
                ' Err.Clear resets the legacy Err object. The tag codigo_SIA_ap_nt_m8 marks
                ' failures from this stage apart from the fallback and outer ones.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.8 - AperturaNT - codigo_SIA_ap_nt_m8 - " & cuenta_mst_m8 & " - " & tec_acc_m8 & " num_part: " & num_part_m8 & " codigo: " & cod_evento_m8 & " particion:" & key_tecn_m8 & " descrip: " & descripcion_m8)
                If registrado_ap_nt_m8 Then GoTo cerrar_rs
            End Try

            ' Fallback, reached when the schedule has three or more characters, verifica_evento
            ' rejects the event, no user matches the zone, or the scan threw before a user's
            ' history entry was written. It mirrors the scan's branches but describes the event
            ' with descripcion_m8, for example "Door 1 - (4)".
            Try

                ' This fallback has no user check, so it records the event whatever the usuarios
                ' query returned, including an empty result.
                If fuera_apert(cuenta_mst_m8, num_part_m8) = True Then

                    If idioma = "English" Then

                        ' Same arguments as the after-hours entry in the scan apart from the
                        ' description. The subsystem stays "2".
                        hist_dat_id_m8(cuenta_mst_m8, num_part_m8, cod_evento_m8,
                                    "OPENING AFTER HOURS", "2", descripcion_m8 & " - (" & zona_m8 & ")" _
                                      , tec_acc_m8, key_tecn_m8, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"),
                                      Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event",
                                 email_m8, sms_m8, Nothing)
                    Else

                        hist_dat_id_m8(cuenta_mst_m8, num_part_m8, cod_evento_m8,
                                    "APERTURA FUERA DE HORARIO", "2", descripcion_m8 & " - (" & zona_m8 & ")" _
                                    , tec_acc_m8, key_tecn_m8, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"),
                                    Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado",
                                    email_m8, sms_m8, Nothing)

                    End If

                    ' Called once per event on every path that records it, after the history entry
                    ' has been passed on.
                    varios_apertura(cuenta_mst_m8, num_part_m8, tec_acc_m8, key_tecn_m8)

                    If idioma = "English" Then
                        ' para la app
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {cuenta_mst_m8, tec_acc_m8, key_tecn_m8, "OPENING AFTER HOURS", "2",
                                        cod_evento_m8, descripcion_m8 & " - (" & zona_m8 & ")", num_part_m8, zona_m8, "", "", arr(0), arr(1), arr(2), Nothing})

                    Else

                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {cuenta_mst_m8, tec_acc_m8, key_tecn_m8, "APERTURA FUERA DE HORARIO", "2",
                        cod_evento_m8, descripcion_m8 & " - (" & zona_m8 & ")", num_part_m8, zona_m8, "", "", arr(0), arr(1), arr(2), Nothing})

                    End If
                Else
                    ' Same precedence as in the scan: after hours first, then late, otherwise
                    ' normal.
                    If pasada_apert(cuenta_mst_m8, num_part_m8) = True Then

                        If idioma = "English" Then
                            hist_dat_id_m8(cuenta_mst_m8, num_part_m8, cod_evento_m8,
                                      "OPENING HOURS LAST", num_subsist_m8, descripcion_m8 & " - (" & zona_m8 & ")" _
                                        , tec_acc_m8, key_tecn_m8, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"),
                                        Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event",
                                   email_m8, sms_m8, Nothing)

                        Else

                            hist_dat_id_m8(cuenta_mst_m8, num_part_m8, cod_evento_m8,
                                    "APERTURA PASADA DE HORARIO", num_subsist_m8, descripcion_m8 & " - (" & zona_m8 & ")" _
                                    , tec_acc_m8, key_tecn_m8, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"),
                                    Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado",
                               email_m8, sms_m8, Nothing)

                        End If

                        varios_apertura(cuenta_mst_m8, num_part_m8, tec_acc_m8, key_tecn_m8)

                        If idioma = "English" Then
                            ' para la app
                            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(New String() {cuenta_mst_m8, tec_acc_m8, key_tecn_m8, "OPENING HOURS LAST", num_subsist_m8,
                                        cod_evento_m8, descripcion_m8 & " - (" & zona_m8 & ")", num_part_m8, zona_m8, "", "", arr(0), arr(1), arr(2), Nothing})

                        Else

                            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(New String() {cuenta_mst_m8, tec_acc_m8, key_tecn_m8, "APERTURA PASADA DE HORARIO", num_subsist_m8,
                         cod_evento_m8, descripcion_m8 & " - (" & zona_m8 & ")", num_part_m8, zona_m8, "", "", arr(0), arr(1), arr(2), Nothing})

                        End If

                    Else

                        ' Normal opening: the label is tipo_evento_m8 and the subsystem is
                        ' num_subsist_m8, both unchanged from the input array.
                        If idioma = "English" Then

                            hist_dat_id_m8(cuenta_mst_m8, num_part_m8, cod_evento_m8,
                                          tipo_evento_m8, num_subsist_m8, descripcion_m8 & " - (" & zona_m8 & ")" _
                                            , tec_acc_m8, key_tecn_m8, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"),
                                            Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event",
                                       email_m8, sms_m8, Nothing)

                        Else

                            hist_dat_id_m8(cuenta_mst_m8, num_part_m8, cod_evento_m8,
                                          tipo_evento_m8, num_subsist_m8, descripcion_m8 & " - (" & zona_m8 & ")" _
                                            , tec_acc_m8, key_tecn_m8, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"),
                                            Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado",
                               email_m8, sms_m8, Nothing)
                        End If

                        varios_apertura(cuenta_mst_m8, num_part_m8, tec_acc_m8, key_tecn_m8)

                        ' para la app
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        ' One call serves both languages because the label is tipo_evento_m8
                        ' whatever idioma is.
                        thread_sms_whats.Start(New String() {cuenta_mst_m8, tec_acc_m8, key_tecn_m8, tipo_evento_m8, num_subsist_m8,
                        cod_evento_m8, descripcion_m8 & " - (" & zona_m8 & ")", num_part_m8, zona_m8, "", "", arr(0), arr(1), arr(2), Nothing})

                    End If
                End If

            Catch ex As Exception
                Err.Clear()
                ' The tag "Fuera Apert" marks failures in the fallback stage. Like the scan's
                ' Catch, it lets execution reach cerrar_rs.
                errors_log(ex.Message, "Servicio Eventos - Module2.8 - AperturaNT - Fuera Apert " & cuenta_mst_m8 & " - " & tec_acc_m8 & " num_part: " & num_part_m8 & " codigo: " & cod_evento_m8 & " particion:" & key_tecn_m8 & " descrip: " & descripcion_m8)
            End Try

' Reached by the GoTo after a matched user and by falling through after the fallback. Both inner
' Try blocks swallow their errors, so this close runs in either case.
cerrar_rs:
            ' A failure here, or in opening the query, lands in the outer Catch below.
            objrecordset.Close()

        Catch ex As Exception
            Err.Clear()
            ' Closing is attempted only when State is nonzero, meaning the recordset is open. The
            ' Filter is cleared first, and the reference is set to Nothing either way.
            If Not objrecordset Is Nothing Then
                If objrecordset.State > 0 Then
                    objrecordset.Filter = ""
                    objrecordset.Close()
                End If
                objrecordset = Nothing
            End If
            ' This outer entry carries no stage tag, which separates query or close failures from
            ' the two inner stages. Nothing is rethrown, so the caller sees no error from this
            ' method once the array has been unpacked.
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - AperturaNT - " & cuenta_mst_m8 & " - " & tec_acc_m8 & " num_part: " & num_part_m8 & " codigo: " & cod_evento_m8 & " particion:" & key_tecn_m8 & " descrip: " & descripcion_m8)
        End Try

    End Sub

End Module
