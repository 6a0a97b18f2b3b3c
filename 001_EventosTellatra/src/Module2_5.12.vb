Imports System.Threading
Imports ADODB
Partial Module Module2_5

    ''' <summary>
    ''' Handles one panel opening passed as a 15-slot object array, which is unpacked by position
    ''' into locals. It loads the usuarios rows for the account and partition. When the raw zone is
    ''' short and verifica_evento accepts the codes, it walks those rows for the first user that
    ''' us_zn1_id accepts and labels the event with that user's nombre; otherwise a second block
    ''' labels it with the incoming description. Either path tries fuera_apert, then pasada_apert,
    ''' then a pass-through label, with text chosen by idioma, and writes history through
    ''' hist_dat_id, calls varios_apertura and starts a verifica_group_sms_mail_notify thread. Each
    ''' block logs its own failures through errors_log, and the recordset is closed at the end.
    ''' </summary>
    Friend Sub apertura_NT(ByVal array_apertura_m5_nt_m5_m5 As Object())
        ' Slots are read by fixed position before any Try, so callers must supply at least 15
        ' elements in exactly this order; a shorter array throws IndexOutOfRangeException out of
        ' this method uncaught.
        Dim codigo_SIA_ap_nt_m5 = array_apertura_m5_nt_m5_m5(0)
        Dim numero_particion_ap_nt_m5 = array_apertura_m5_nt_m5_m5(1)
        Dim codigo_ap_nt_m5 = array_apertura_m5_nt_m5_m5(2)
        Dim tipo_ap_nt_m5 = array_apertura_m5_nt_m5_m5(3)
        Dim codigo_ademas_ap_nt_m5 = array_apertura_m5_nt_m5_m5(4)
        Dim zona_ademas_ap_nt_m5 = array_apertura_m5_nt_m5_m5(5)
        Dim descrip_ap_nt_m5 = array_apertura_m5_nt_m5_m5(6)
        Dim nom_cli_ap_nt_m5 = array_apertura_m5_nt_m5_m5(7)
        Dim nom_user_ap_nt_m5 = array_apertura_m5_nt_m5_m5(8)
        Dim grupos_nt_m5 = array_apertura_m5_nt_m5_m5(9)
        Dim area_nt_m5 = array_apertura_m5_nt_m5_m5(10)
        Dim add_ap_nt_m5 = array_apertura_m5_nt_m5_m5(11)
        Dim id_rec_ap_nt_m5 = array_apertura_m5_nt_m5_m5(12)
        Dim zona_cruda_ap_nt_m5 = array_apertura_m5_nt_m5_m5(13)
        Dim cod_eve_ap_nt_m5 = array_apertura_m5_nt_m5_m5(14)
        Dim rs_ap_nt_m5 As New Recordset
        Dim registrado_ap_nt_m5 As Boolean = False
        ' Upper bound 3 gives four slots, but only 0 to 2 are filled, and nothing below changes
        ' them, so every notification thread gets three empty strings at positions 11 to 13 of its
        ' array.
        Dim array_varios_group_nt_ap(3) As String
        array_varios_group_nt_ap(0) = ""
        array_varios_group_nt_ap(1) = ""
        array_varios_group_nt_ap(2) = ""


        Try
            ' Val of an empty or non-numeric type is 0, so the event code then stands in for it: a
            ' type of "0" with cod_eve 7 becomes 7, and every label below reads "... - (7)". A
            ' nonzero type is kept as is.
            If Val(tipo_ap_nt_m5) = 0 And cod_eve_ap_nt_m5 > 0 Then
                tipo_ap_nt_m5 = cod_eve_ap_nt_m5
            End If
            ' Single quotes in both values are doubled so they stay inside the SQL string
            ' literals. The recordset is opened on the shared dbs connection.
            rs_ap_nt_m5.Open("select * from usuarios where cuenta_mst = '" & Replace(codigo_SIA_ap_nt_m5 & "", "'", "''") & "' and num_part = '" & Replace(numero_particion_ap_nt_m5 & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Try
                ' Len of Nothing is 0, so a missing raw zone also enters the user scan; a zone of
                ' "12" enters it, "123" goes straight to the description-based block below.
                If Len(zona_cruda_ap_nt_m5) < 3 Then
                    If verifica_evento(codigo_ap_nt_m5, codigo_ademas_ap_nt_m5) = True Then
                        Do While Not rs_ap_nt_m5.EOF
                            ' Rows are tested in recordset order and only the first accepted user
                            ' is used; a null usr field becomes an empty string through
                            ' DBNull.ToString before the check.
                            If us_zn1_id(rs_ap_nt_m5.Fields("usr").Value.ToString, tipo_ap_nt_m5) = True Then
                                ' The checks are ordered, so when both fuera_apert and
                                ' pasada_apert would be true the after-hours label wins and
                                ' pasada_apert is never called.
                                If fuera_apert(codigo_SIA_ap_nt_m5, numero_particion_ap_nt_m5) = True Then
                                    If idioma = "English" Then
                                        ' The sixth slot joins the user's nombre and the type, so
                                        ' a nombre "Admin" with type 7 gives "Admin - (7)"; the
                                        ' after-hours branch always sends "2" in the fifth slot
                                        ' where the other branches send zona_ademas.
                                        hist_dat_id({codigo_SIA_ap_nt_m5, numero_particion_ap_nt_m5, codigo_ap_nt_m5, "OPENING AFTER HOURS", "2", rs_ap_nt_m5.Fields("nombre").Value.ToString & " - (" & tipo_ap_nt_m5 & ")", nom_cli_ap_nt_m5, nom_user_ap_nt_m5, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", add_ap_nt_m5, id_rec_ap_nt_m5, Nothing})
                                    Else
                                        hist_dat_id({codigo_SIA_ap_nt_m5, numero_particion_ap_nt_m5, codigo_ap_nt_m5, "APERTURA FUERA DE HORARIO", "2", rs_ap_nt_m5.Fields("nombre").Value.ToString & " - (" & tipo_ap_nt_m5 & ")", nom_cli_ap_nt_m5, nom_user_ap_nt_m5, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", add_ap_nt_m5, id_rec_ap_nt_m5, Nothing})
                                    End If
                                    registrado_ap_nt_m5 = True
                                    ' Called after the history write and before the thread starts,
                                    ' with the same four arguments in every branch.
                                    varios_apertura(codigo_SIA_ap_nt_m5, numero_particion_ap_nt_m5, nom_cli_ap_nt_m5, nom_user_ap_nt_m5)


                                    If idioma = "English" Then
                                        ' Each branch overwrites the shared thread_sms_whats field
                                        ' with a new thread that is never joined, so this method
                                        ' returns without waiting for SMS, mail or notification
                                        ' sending; the string array arrives as the thread's single
                                        ' object argument.
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m5, nom_cli_ap_nt_m5, nom_user_ap_nt_m5, "OPENING AFTER HOURS", "2", codigo_ap_nt_m5, rs_ap_nt_m5.Fields("nombre").Value.ToString & " - (" & tipo_ap_nt_m5 & ")", numero_particion_ap_nt_m5, tipo_ap_nt_m5, "", "", array_varios_group_nt_ap(0), array_varios_group_nt_ap(1), array_varios_group_nt_ap(2), Nothing})
                                    Else
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m5, nom_cli_ap_nt_m5, nom_user_ap_nt_m5, "APERTURA FUERA DE HORARIO", "2", codigo_ap_nt_m5, rs_ap_nt_m5.Fields("nombre").Value.ToString & " - (" & tipo_ap_nt_m5 & ")", numero_particion_ap_nt_m5, tipo_ap_nt_m5, "", "", array_varios_group_nt_ap(0), array_varios_group_nt_ap(1), array_varios_group_nt_ap(2), Nothing})
                                    End If
                                ElseIf pasada_apert(codigo_SIA_ap_nt_m5, numero_particion_ap_nt_m5) = True Then
                                    If idioma = "English" Then
                                        ' The late label carries zona_ademas in the fifth slot
                                        ' rather than the fixed "2" used for after-hours openings.
                                        hist_dat_id({codigo_SIA_ap_nt_m5, numero_particion_ap_nt_m5, codigo_ap_nt_m5, "OPENING HOURS LAST", zona_ademas_ap_nt_m5, rs_ap_nt_m5.Fields("nombre").Value.ToString & " - (" & tipo_ap_nt_m5 & ")", nom_cli_ap_nt_m5, nom_user_ap_nt_m5, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", add_ap_nt_m5, id_rec_ap_nt_m5, Nothing})
                                    Else
                                        hist_dat_id({codigo_SIA_ap_nt_m5, numero_particion_ap_nt_m5, codigo_ap_nt_m5, "APERTURA PASADA DE HORARIO", zona_ademas_ap_nt_m5, rs_ap_nt_m5.Fields("nombre").Value.ToString & " - (" & tipo_ap_nt_m5 & ")", nom_cli_ap_nt_m5, nom_user_ap_nt_m5, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", add_ap_nt_m5, id_rec_ap_nt_m5, Nothing})
                                    End If
                                    registrado_ap_nt_m5 = True
                                    varios_apertura(codigo_SIA_ap_nt_m5, numero_particion_ap_nt_m5, nom_cli_ap_nt_m5, nom_user_ap_nt_m5)


                                    If idioma = "English" Then
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m5, nom_cli_ap_nt_m5, nom_user_ap_nt_m5, "OPENING HOURS LAST", zona_ademas_ap_nt_m5, codigo_ap_nt_m5, rs_ap_nt_m5.Fields("nombre").Value.ToString & " - (" & tipo_ap_nt_m5 & ")", numero_particion_ap_nt_m5, tipo_ap_nt_m5, "", "", array_varios_group_nt_ap(0), array_varios_group_nt_ap(1), array_varios_group_nt_ap(2), Nothing})
                                    Else
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m5, nom_cli_ap_nt_m5, nom_user_ap_nt_m5, "APERTURA PASADA DE HORARIO", zona_ademas_ap_nt_m5, codigo_ap_nt_m5, rs_ap_nt_m5.Fields("nombre").Value.ToString & " - (" & tipo_ap_nt_m5 & ")", numero_particion_ap_nt_m5, tipo_ap_nt_m5, "", "", array_varios_group_nt_ap(0), array_varios_group_nt_ap(1), array_varios_group_nt_ap(2), Nothing})
                                    End If
                                Else
                                    If idioma = "English" Then
                                        ' When neither time check fires, the incoming
                                        ' codigo_ademas replaces the fixed label, so only the
                                        ' dispatch note differs between languages.
                                        hist_dat_id({codigo_SIA_ap_nt_m5, numero_particion_ap_nt_m5, codigo_ap_nt_m5, codigo_ademas_ap_nt_m5, zona_ademas_ap_nt_m5, rs_ap_nt_m5.Fields("nombre").Value.ToString & " - (" & tipo_ap_nt_m5 & ")", nom_cli_ap_nt_m5, nom_user_ap_nt_m5, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", add_ap_nt_m5, id_rec_ap_nt_m5, Nothing})
                                    Else
                                        hist_dat_id({codigo_SIA_ap_nt_m5, numero_particion_ap_nt_m5, codigo_ap_nt_m5, codigo_ademas_ap_nt_m5, zona_ademas_ap_nt_m5, rs_ap_nt_m5.Fields("nombre").Value.ToString & " - (" & tipo_ap_nt_m5 & ")", nom_cli_ap_nt_m5, nom_user_ap_nt_m5, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", add_ap_nt_m5, id_rec_ap_nt_m5, Nothing})
                                    End If
                                    registrado_ap_nt_m5 = True
                                    varios_apertura(codigo_SIA_ap_nt_m5, numero_particion_ap_nt_m5, nom_cli_ap_nt_m5, nom_user_ap_nt_m5)
                                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                    ' The label here is codigo_ademas, not a fixed text, so one
                                    ' call serves both languages.
                                    thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m5, nom_cli_ap_nt_m5, nom_user_ap_nt_m5, codigo_ademas_ap_nt_m5, zona_ademas_ap_nt_m5, codigo_ap_nt_m5, rs_ap_nt_m5.Fields("nombre").Value.ToString & " - (" & tipo_ap_nt_m5 & ")", numero_particion_ap_nt_m5, tipo_ap_nt_m5, "", "", array_varios_group_nt_ap(0), array_varios_group_nt_ap(1), array_varios_group_nt_ap(2), Nothing})
                                End If
                                ' Jumping to the close skips the description-based block, so a
                                ' matched user produces exactly one history row and one
                                ' notification thread.
                                GoTo l_nt_m5_ap
                            End If
                            ' When no row is accepted the loop ends at EOF and execution falls
                            ' through to the block below.
                            rs_ap_nt_m5.MoveNext()
                        Loop
                    End If
                End If
            Catch ex As Exception
                ' Err is reset for VB-style error handling, then context is logged; unless the
                ' history entry was already written, execution continues into the block below,
                ' which labels the event with the description.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - AperturaNT - codigo_SIA_ap_nt_m5 - " & codigo_SIA_ap_nt_m5 & " - " & nom_cli_ap_nt_m5 & " num_part: " & numero_particion_ap_nt_m5 & " codigo: " & codigo_ap_nt_m5 & " particion:" & nom_user_ap_nt_m5 & " descrip: " & descrip_ap_nt_m5)
                If registrado_ap_nt_m5 Then GoTo l_nt_m5_ap
            End Try
            Try
                ' Reached when no user matched, the raw zone has three or more characters,
                ' verifica_evento returned False, or the block above threw before the history
                ' entry was written; the same three-way choice is made with descrip in place of
                ' the user name.
                If fuera_apert(codigo_SIA_ap_nt_m5, numero_particion_ap_nt_m5) = True Then
                    If idioma = "English" Then
                        ' The sixth slot uses the event description instead of a user's nombre,
                        ' for example "Door open - (7)".
                        hist_dat_id({codigo_SIA_ap_nt_m5, numero_particion_ap_nt_m5, codigo_ap_nt_m5, "OPENING AFTER HOURS", "2", descrip_ap_nt_m5 & " - (" & tipo_ap_nt_m5 & ")", nom_cli_ap_nt_m5, nom_user_ap_nt_m5, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", add_ap_nt_m5, id_rec_ap_nt_m5, Nothing})
                    Else
                        hist_dat_id({codigo_SIA_ap_nt_m5, numero_particion_ap_nt_m5, codigo_ap_nt_m5, "APERTURA FUERA DE HORARIO", "2", descrip_ap_nt_m5 & " - (" & tipo_ap_nt_m5 & ")", nom_cli_ap_nt_m5, nom_user_ap_nt_m5, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", add_ap_nt_m5, id_rec_ap_nt_m5, Nothing})
                    End If
                    varios_apertura(codigo_SIA_ap_nt_m5, numero_particion_ap_nt_m5, nom_cli_ap_nt_m5, nom_user_ap_nt_m5)


                    If idioma = "English" Then
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m5, nom_cli_ap_nt_m5, nom_user_ap_nt_m5, "OPENING AFTER HOURS", "2", codigo_ap_nt_m5, descrip_ap_nt_m5 & " - (" & tipo_ap_nt_m5 & ")", numero_particion_ap_nt_m5, tipo_ap_nt_m5, "", "", array_varios_group_nt_ap(0), array_varios_group_nt_ap(1), array_varios_group_nt_ap(2), Nothing})
                    Else
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m5, nom_cli_ap_nt_m5, nom_user_ap_nt_m5, "APERTURA FUERA DE HORARIO", "2", codigo_ap_nt_m5, descrip_ap_nt_m5 & " - (" & tipo_ap_nt_m5 & ")", numero_particion_ap_nt_m5, tipo_ap_nt_m5, "", "", array_varios_group_nt_ap(0), array_varios_group_nt_ap(1), array_varios_group_nt_ap(2), Nothing})
                    End If
                ElseIf pasada_apert(codigo_SIA_ap_nt_m5, numero_particion_ap_nt_m5) = True Then
                    If idioma = "English" Then
                        hist_dat_id({codigo_SIA_ap_nt_m5, numero_particion_ap_nt_m5, codigo_ap_nt_m5, "OPENING HOURS LAST", zona_ademas_ap_nt_m5, descrip_ap_nt_m5 & " - (" & tipo_ap_nt_m5 & ")", nom_cli_ap_nt_m5, nom_user_ap_nt_m5, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", add_ap_nt_m5, id_rec_ap_nt_m5, Nothing})
                    Else
                        hist_dat_id({codigo_SIA_ap_nt_m5, numero_particion_ap_nt_m5, codigo_ap_nt_m5, "APERTURA PASADA DE HORARIO", zona_ademas_ap_nt_m5, descrip_ap_nt_m5 & " - (" & tipo_ap_nt_m5 & ")", nom_cli_ap_nt_m5, nom_user_ap_nt_m5, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", add_ap_nt_m5, id_rec_ap_nt_m5, Nothing})
                    End If
                    varios_apertura(codigo_SIA_ap_nt_m5, numero_particion_ap_nt_m5, nom_cli_ap_nt_m5, nom_user_ap_nt_m5)

                    If idioma = "English" Then
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m5, nom_cli_ap_nt_m5, nom_user_ap_nt_m5, "OPENING HOURS LAST", zona_ademas_ap_nt_m5, codigo_ap_nt_m5, descrip_ap_nt_m5 & " - (" & tipo_ap_nt_m5 & ")", numero_particion_ap_nt_m5, tipo_ap_nt_m5, "", "", array_varios_group_nt_ap(0), array_varios_group_nt_ap(1), array_varios_group_nt_ap(2), Nothing})
                    Else
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m5, nom_cli_ap_nt_m5, nom_user_ap_nt_m5, "APERTURA PASADA DE HORARIO", zona_ademas_ap_nt_m5, codigo_ap_nt_m5, descrip_ap_nt_m5 & " - (" & tipo_ap_nt_m5 & ")", numero_particion_ap_nt_m5, tipo_ap_nt_m5, "", "", array_varios_group_nt_ap(0), array_varios_group_nt_ap(1), array_varios_group_nt_ap(2), Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id({codigo_SIA_ap_nt_m5, numero_particion_ap_nt_m5, codigo_ap_nt_m5, codigo_ademas_ap_nt_m5, zona_ademas_ap_nt_m5, descrip_ap_nt_m5 & " - (" & tipo_ap_nt_m5 & ")", nom_cli_ap_nt_m5, nom_user_ap_nt_m5, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", add_ap_nt_m5, id_rec_ap_nt_m5, Nothing})
                    Else
                        hist_dat_id({codigo_SIA_ap_nt_m5, numero_particion_ap_nt_m5, codigo_ap_nt_m5, codigo_ademas_ap_nt_m5, zona_ademas_ap_nt_m5, descrip_ap_nt_m5 & " - (" & tipo_ap_nt_m5 & ")", nom_cli_ap_nt_m5, nom_user_ap_nt_m5, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", add_ap_nt_m5, id_rec_ap_nt_m5, Nothing})
                    End If
                    varios_apertura(codigo_SIA_ap_nt_m5, numero_particion_ap_nt_m5, nom_cli_ap_nt_m5, nom_user_ap_nt_m5)

                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                    ' The thread array mirrors the history call: label at index 3, zona_ademas at
                    ' 4, description at 6, type at 8, and Nothing in the last slot.
                    thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m5, nom_cli_ap_nt_m5, nom_user_ap_nt_m5, codigo_ademas_ap_nt_m5, zona_ademas_ap_nt_m5, codigo_ap_nt_m5, descrip_ap_nt_m5 & " - (" & tipo_ap_nt_m5 & ")", numero_particion_ap_nt_m5, tipo_ap_nt_m5, "", "", array_varios_group_nt_ap(0), array_varios_group_nt_ap(1), array_varios_group_nt_ap(2), Nothing})
                End If
            Catch ex As Exception
                Err.Clear()
                ' The "Fuera Apert" tag in the message separates failures in this block from those
                ' in the user scan.
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - AperturaNT - Fuera Apert " & codigo_SIA_ap_nt_m5 & " - " & nom_cli_ap_nt_m5 & " num_part: " & numero_particion_ap_nt_m5 & " codigo: " & codigo_ap_nt_m5 & " particion:" & nom_user_ap_nt_m5 & " descrip: " & descrip_ap_nt_m5)
            End Try
' Target of the GoTo above; both the matched-user path and the fallback path end here.
l_nt_m5_ap:
            ' This close runs only when neither nested block's exception escapes; failures in Open
            ' or here are handled by the outer Catch.
            rs_ap_nt_m5.Close()
        Catch ex As Exception
            Err.Clear()
            If Not rs_ap_nt_m5 Is Nothing Then
                ' State above 0 means the recordset is open; when Open itself failed the state
                ' stays 0 and Close is skipped, avoiding a second exception inside the handler.
                If (rs_ap_nt_m5.State > 0) Then
                    rs_ap_nt_m5.Filter = ""
                    rs_ap_nt_m5.Close()
                End If
                rs_ap_nt_m5 = Nothing
            End If
            ' Logged after the cleanup, with the module tag but no block tag, so failures in
            ' opening or closing the recordset can be told apart from the two inner blocks.
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - AperturaNT - " & codigo_SIA_ap_nt_m5 & " - " & nom_cli_ap_nt_m5 & " num_part: " & numero_particion_ap_nt_m5 & " codigo: " & codigo_ap_nt_m5 & " particion:" & nom_user_ap_nt_m5 & " descrip: " & descrip_ap_nt_m5)
        End Try
    End Sub
End Module
