' Records an opening event for an account and notifies about it. It unpacks a fifteen-slot
' argument array and reads the usuarios rows for the account and number. It writes one history
' entry through hist_dat_id_m0, then calls varios_apertura, then starts a background thread on
' verifica_group_sms_mail_notify. The label is chosen in a fixed order: fuera_apert first, then
' pasada_apert, otherwise the incoming event code. A user row that passes verifica_evento and
' us_zn1_id supplies the name on the entry; otherwise a fallback block uses the event description,
' and a flag keeps both paths from writing history. The recordset on the shared dbs connection is
' closed at the common exit label or in the outer handler, and caught failures go to errors_log
' without being rethrown.
Partial Module Module2

    ''' <summary>
    ''' The caller packs the values in a fixed order at indexes 0 to 14. Every slot up to 14 is read
    ''' before the first Try, so a shorter array throws IndexOutOfRangeException, which this method
    ''' does not catch.
    ''' </summary>
    Private Sub apertura_NT(ByVal array_apertura_m0_nt_m0_m0() As Object)
        ' Every value stays typed as Object, so the later Val call, the > comparison and the
        ' string concatenations rely on late binding. Nothing is converted or checked while
        ' unpacking.
        Dim cuenta_apertura_m0_nt_m0 As Object = array_apertura_m0_nt_m0_m0(0)
        Dim num_apertura_m0_nt_m0 As Object = array_apertura_m0_nt_m0_m0(1)
        Dim codigo_SIA_ap_nt_m0 As Object = array_apertura_m0_nt_m0_m0(2)
        Dim unidad_apertura_m0_nt_m0 As Object = array_apertura_m0_nt_m0_m0(3)
        ' When neither schedule check matches, this code becomes the history label and the
        ' notification label.
        Dim codigo_evento_nt_m0 As Object = array_apertura_m0_nt_m0_m0(4)
        Dim num_zona_nt As Object = array_apertura_m0_nt_m0_m0(5)
        ' Names the entry only when no user row does, and appears in every log message.
        Dim descrip_evento_nt_m0 As Object = array_apertura_m0_nt_m0_m0(6)
        Dim clave_casa_apertura_m0_nt_m0 As Object = array_apertura_m0_nt_m0_m0(7)
        Dim clave_part_apertura_m0_nt_m0 As Object = array_apertura_m0_nt_m0_m0(8)
        Dim particion_apertura_m0_nt_m0 As Object = array_apertura_m0_nt_m0_m0(9)
        Dim abonado_apertura_m0_nt_m0 As Object = array_apertura_m0_nt_m0_m0(10)
        Dim num_alarma_apertura_m0_nt_m0 As Object = array_apertura_m0_nt_m0_m0(11)
        Dim id_alarma_apertura_m0_nt_m0 As Object = array_apertura_m0_nt_m0_m0(12)
        Dim id_abonado_apertura_m0_nt_m0 As Object = array_apertura_m0_nt_m0_m0(13)
        Dim id_unidad_apertura_m0_nt_m0 As Object = array_apertura_m0_nt_m0_m0(14)

        ' The recordset is created before the Try so the outer handler can still inspect and close
        ' it when Open or a later step fails.
        Dim Rs_introd_usr_m0 As New ADODB.Recordset
        ' The upper bound 3 gives four slots, and only the first three are set. Nothing in this
        ' method fills them later, so notification slots 11 to 13 always carry empty strings.
        Dim nombres_alarma_apertura_m0(3) As String : nombres_alarma_apertura_m0(0) = "" : nombres_alarma_apertura_m0(1) = "" : nombres_alarma_apertura_m0(2) = ""

        Try
            ' A missing unit falls back to the unit id. Val returns 0 for "", "0" or text without
            ' leading digits, so unit "" with id 7 becomes 7, while unit "12A" gives 12 and is
            ' kept. And does not short-circuit, so the id comparison is evaluated even when the
            ' unit is set.
            If Val(unidad_apertura_m0_nt_m0) = 0 And id_unidad_apertura_m0_nt_m0 > 0 Then unidad_apertura_m0_nt_m0 = id_unidad_apertura_m0_nt_m0
            ' Selects the users of this account and number. Single quotes in both values are
            ' doubled, so an account O'1 becomes 'O''1' inside the literal. The cursor is
            ' read-only, and the rows are only walked forward below.
            Rs_introd_usr_m0.Open("select * from usuarios where cuenta_mst = '" & Replace(Convert.ToString(cuenta_apertura_m0_nt_m0), "'", "''") & "' and num_part = '" & Replace(Convert.ToString(num_apertura_m0_nt_m0), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' Tells the inner handler whether a user-based history entry already exists, which
            ' decides whether the fallback still has to run.
            Dim historial_usuario_m0 As Boolean = False
            Try
                ' The user search runs only for a subscriber id shorter than three characters. Len
                ' of Nothing is 0, so a missing id also enters it, while a string id such as "123"
                ' skips straight to the fallback.
                If Len(id_abonado_apertura_m0_nt_m0) < 3 Then
                    ' verifica_evento judges the SIA code and event code pair. When it returns
                    ' False, no user is looked up and the description-based entry is written
                    ' instead.
                    If verifica_evento(codigo_SIA_ap_nt_m0, codigo_evento_nt_m0) Then
                        ' Rows are visited in recordset order. An empty result ends the loop at
                        ' once and leads to the fallback.
                        Do While Rs_introd_usr_m0.EOF = False
                            ' us_zn1_id receives the usr column and the possibly substituted unit.
                            ' The first row it accepts is the only one used, because every branch
                            ' below ends in the jump to fin_apertura_nt.
                            If us_zn1_id(Rs_introd_usr_m0.Fields("usr").Value.ToString, unidad_apertura_m0_nt_m0) Then

                                ' fuera_apert is tested before pasada_apert, so when both would
                                ' hold, the after-hours label wins and the zone is forced to "2".
                                If fuera_apert(cuenta_apertura_m0_nt_m0, num_apertura_m0_nt_m0) Then
                                    If (idioma = "English") Then
                                        ' History array layout: account, number, SIA code, label,
                                        ' zone, name with unit, house key, partition key, time,
                                        ' date, dispatch text, alarm number, alarm id, and Nothing
                                        ' in slot 13. A name Admin with unit 4 becomes "Admin -
                                        ' (4)". Converting Now to UTC and back yields local time
                                        ' again.
                                        hist_dat_id_m0({cuenta_apertura_m0_nt_m0, num_apertura_m0_nt_m0, codigo_SIA_ap_nt_m0, "OPENING AFTER HOURS", "2", Rs_introd_usr_m0.Fields("nombre").Value.ToString & " - (" & unidad_apertura_m0_nt_m0 & ")", clave_casa_apertura_m0_nt_m0, clave_part_apertura_m0_nt_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", num_alarma_apertura_m0_nt_m0, id_alarma_apertura_m0_nt_m0, Nothing})
                                    Else
                                        hist_dat_id_m0({cuenta_apertura_m0_nt_m0, num_apertura_m0_nt_m0, codigo_SIA_ap_nt_m0, "APERTURA FUERA DE HORARIO", "2", Rs_introd_usr_m0.Fields("nombre").Value.ToString & " - (" & unidad_apertura_m0_nt_m0 & ")", clave_casa_apertura_m0_nt_m0, clave_part_apertura_m0_nt_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", num_alarma_apertura_m0_nt_m0, id_alarma_apertura_m0_nt_m0, Nothing})
                                    End If
                                    ' The flag sits between the history call and varios_apertura.
                                    ' Set any earlier, it would suppress the fallback even though
                                    ' no entry was written. Set any later, a failure in
                                    ' varios_apertura or the thread start would produce a second,
                                    ' description-based entry.
                                    historial_usuario_m0 = True
                                    ' Called after every recorded opening, after the history entry
                                    ' and before the notification thread. It receives only the
                                    ' account, number, house key and partition key.
                                    Call varios_apertura(cuenta_apertura_m0_nt_m0, num_apertura_m0_nt_m0, clave_casa_apertura_m0_nt_m0, clave_part_apertura_m0_nt_m0)

                                    If (idioma = "English") Then
                                        ' The notification layout differs from the history layout:
                                        ' account, house key, partition key, label, zone, SIA
                                        ' code, name with unit, number, unit, two empty slots,
                                        ' three alarm names, and slot 14 left Nothing. Upper bound
                                        ' 14 gives fifteen slots, and each Object value is
                                        ' converted to String on assignment.
                                        Dim parametros_group_sms_mail_notify_m0(14) As String
                                        parametros_group_sms_mail_notify_m0(0) = cuenta_apertura_m0_nt_m0
                                        parametros_group_sms_mail_notify_m0(1) = clave_casa_apertura_m0_nt_m0
                                        parametros_group_sms_mail_notify_m0(2) = clave_part_apertura_m0_nt_m0
                                        parametros_group_sms_mail_notify_m0(3) = "OPENING AFTER HOURS"
                                        parametros_group_sms_mail_notify_m0(4) = "2"
                                        parametros_group_sms_mail_notify_m0(5) = codigo_SIA_ap_nt_m0
                                        parametros_group_sms_mail_notify_m0(6) = Rs_introd_usr_m0.Fields("nombre").Value.ToString & " - (" & unidad_apertura_m0_nt_m0 & ")"
                                        parametros_group_sms_mail_notify_m0(7) = num_apertura_m0_nt_m0
                                        parametros_group_sms_mail_notify_m0(8) = unidad_apertura_m0_nt_m0
                                        parametros_group_sms_mail_notify_m0(9) = ""
                                        parametros_group_sms_mail_notify_m0(10) = ""
                                        parametros_group_sms_mail_notify_m0(11) = nombres_alarma_apertura_m0(0)
                                        parametros_group_sms_mail_notify_m0(12) = nombres_alarma_apertura_m0(1)
                                        parametros_group_sms_mail_notify_m0(13) = nombres_alarma_apertura_m0(2)
                                        ' thread_sms_whats is shared module state. Each start
                                        ' replaces the stored reference with the new thread and
                                        ' neither waits for nor stops an earlier one. The array
                                        ' reaches verifica_group_sms_mail_notify as the thread's
                                        ' single Object argument, so sending runs apart from the
                                        ' rest of this method.
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(parametros_group_sms_mail_notify_m0)
                                    Else
                                        Dim parametros_group_sms_mail_notify_m0(14) As String
                                        parametros_group_sms_mail_notify_m0(0) = cuenta_apertura_m0_nt_m0
                                        parametros_group_sms_mail_notify_m0(1) = clave_casa_apertura_m0_nt_m0
                                        parametros_group_sms_mail_notify_m0(2) = clave_part_apertura_m0_nt_m0
                                        parametros_group_sms_mail_notify_m0(3) = "APERTURA FUERA DE HORARIO"
                                        parametros_group_sms_mail_notify_m0(4) = "2"
                                        parametros_group_sms_mail_notify_m0(5) = codigo_SIA_ap_nt_m0
                                        parametros_group_sms_mail_notify_m0(6) = Rs_introd_usr_m0.Fields("nombre").Value.ToString & " - (" & unidad_apertura_m0_nt_m0 & ")"
                                        parametros_group_sms_mail_notify_m0(7) = num_apertura_m0_nt_m0
                                        parametros_group_sms_mail_notify_m0(8) = unidad_apertura_m0_nt_m0
                                        parametros_group_sms_mail_notify_m0(9) = ""
                                        parametros_group_sms_mail_notify_m0(10) = ""
                                        parametros_group_sms_mail_notify_m0(11) = nombres_alarma_apertura_m0(0)
                                        parametros_group_sms_mail_notify_m0(12) = nombres_alarma_apertura_m0(1)
                                        parametros_group_sms_mail_notify_m0(13) = nombres_alarma_apertura_m0(2)
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(parametros_group_sms_mail_notify_m0)
                                    End If
                                ElseIf pasada_apert(cuenta_apertura_m0_nt_m0, num_apertura_m0_nt_m0) Then
                                    ' The past-hours branch is reached only when fuera_apert
                                    ' returned False. Here the incoming zone number is kept
                                    ' instead of the fixed "2".
                                    If (idioma = "English") Then
                                        hist_dat_id_m0({cuenta_apertura_m0_nt_m0, num_apertura_m0_nt_m0, codigo_SIA_ap_nt_m0, "OPENING HOURS LAST", num_zona_nt, Rs_introd_usr_m0.Fields("nombre").Value.ToString & " - (" & unidad_apertura_m0_nt_m0 & ")", clave_casa_apertura_m0_nt_m0, clave_part_apertura_m0_nt_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", num_alarma_apertura_m0_nt_m0, id_alarma_apertura_m0_nt_m0, Nothing})
                                    Else
                                        hist_dat_id_m0({cuenta_apertura_m0_nt_m0, num_apertura_m0_nt_m0, codigo_SIA_ap_nt_m0, "APERTURA PASADA DE HORARIO", num_zona_nt, Rs_introd_usr_m0.Fields("nombre").Value.ToString & " - (" & unidad_apertura_m0_nt_m0 & ")", clave_casa_apertura_m0_nt_m0, clave_part_apertura_m0_nt_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", num_alarma_apertura_m0_nt_m0, id_alarma_apertura_m0_nt_m0, Nothing})
                                    End If
                                    historial_usuario_m0 = True
                                    Call varios_apertura(cuenta_apertura_m0_nt_m0, num_apertura_m0_nt_m0, clave_casa_apertura_m0_nt_m0, clave_part_apertura_m0_nt_m0)

                                    If (idioma = "English") Then
                                        Dim parametros_group_sms_mail_notify_m0(14) As String
                                        parametros_group_sms_mail_notify_m0(0) = cuenta_apertura_m0_nt_m0
                                        parametros_group_sms_mail_notify_m0(1) = clave_casa_apertura_m0_nt_m0
                                        parametros_group_sms_mail_notify_m0(2) = clave_part_apertura_m0_nt_m0
                                        parametros_group_sms_mail_notify_m0(3) = "OPENING HOURS LAST"
                                        parametros_group_sms_mail_notify_m0(4) = num_zona_nt
                                        parametros_group_sms_mail_notify_m0(5) = codigo_SIA_ap_nt_m0
                                        parametros_group_sms_mail_notify_m0(6) = Rs_introd_usr_m0.Fields("nombre").Value.ToString & " - (" & unidad_apertura_m0_nt_m0 & ")"
                                        parametros_group_sms_mail_notify_m0(7) = num_apertura_m0_nt_m0
                                        parametros_group_sms_mail_notify_m0(8) = unidad_apertura_m0_nt_m0
                                        parametros_group_sms_mail_notify_m0(9) = ""
                                        parametros_group_sms_mail_notify_m0(10) = ""
                                        parametros_group_sms_mail_notify_m0(11) = nombres_alarma_apertura_m0(0)
                                        parametros_group_sms_mail_notify_m0(12) = nombres_alarma_apertura_m0(1)
                                        parametros_group_sms_mail_notify_m0(13) = nombres_alarma_apertura_m0(2)
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(parametros_group_sms_mail_notify_m0)
                                    Else
                                        Dim parametros_group_sms_mail_notify_m0(14) As String
                                        parametros_group_sms_mail_notify_m0(0) = cuenta_apertura_m0_nt_m0
                                        parametros_group_sms_mail_notify_m0(1) = clave_casa_apertura_m0_nt_m0
                                        parametros_group_sms_mail_notify_m0(2) = clave_part_apertura_m0_nt_m0
                                        parametros_group_sms_mail_notify_m0(3) = "APERTURA PASADA DE HORARIO"
                                        parametros_group_sms_mail_notify_m0(4) = num_zona_nt
                                        parametros_group_sms_mail_notify_m0(5) = codigo_SIA_ap_nt_m0
                                        parametros_group_sms_mail_notify_m0(6) = Rs_introd_usr_m0.Fields("nombre").Value.ToString & " - (" & unidad_apertura_m0_nt_m0 & ")"
                                        parametros_group_sms_mail_notify_m0(7) = num_apertura_m0_nt_m0
                                        parametros_group_sms_mail_notify_m0(8) = unidad_apertura_m0_nt_m0
                                        parametros_group_sms_mail_notify_m0(9) = ""
                                        parametros_group_sms_mail_notify_m0(10) = ""
                                        parametros_group_sms_mail_notify_m0(11) = nombres_alarma_apertura_m0(0)
                                        parametros_group_sms_mail_notify_m0(12) = nombres_alarma_apertura_m0(1)
                                        parametros_group_sms_mail_notify_m0(13) = nombres_alarma_apertura_m0(2)
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(parametros_group_sms_mail_notify_m0)
                                    End If
                                Else
                                    ' Neither schedule check matched, so the incoming event code
                                    ' becomes the label and only the dispatch text depends on
                                    ' idioma. Any idioma value other than "English" selects the
                                    ' Spanish texts.
                                    If (idioma = "English") Then
                                        hist_dat_id_m0({cuenta_apertura_m0_nt_m0, num_apertura_m0_nt_m0, codigo_SIA_ap_nt_m0, codigo_evento_nt_m0, num_zona_nt, Rs_introd_usr_m0.Fields("nombre").Value.ToString & " - (" & unidad_apertura_m0_nt_m0 & ")", clave_casa_apertura_m0_nt_m0, clave_part_apertura_m0_nt_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", num_alarma_apertura_m0_nt_m0, id_alarma_apertura_m0_nt_m0, Nothing})
                                    Else
                                        hist_dat_id_m0({cuenta_apertura_m0_nt_m0, num_apertura_m0_nt_m0, codigo_SIA_ap_nt_m0, codigo_evento_nt_m0, num_zona_nt, Rs_introd_usr_m0.Fields("nombre").Value.ToString & " - (" & unidad_apertura_m0_nt_m0 & ")", clave_casa_apertura_m0_nt_m0, clave_part_apertura_m0_nt_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", num_alarma_apertura_m0_nt_m0, id_alarma_apertura_m0_nt_m0, Nothing})
                                    End If
                                    historial_usuario_m0 = True
                                    Call varios_apertura(cuenta_apertura_m0_nt_m0, num_apertura_m0_nt_m0, clave_casa_apertura_m0_nt_m0, clave_part_apertura_m0_nt_m0)
                                    ' This notification is built once for both languages, since no
                                    ' slot depends on idioma when the label is the event code.
                                    Dim parametros_group_sms_mail_notify_m0(14) As String
                                    parametros_group_sms_mail_notify_m0(0) = cuenta_apertura_m0_nt_m0
                                    parametros_group_sms_mail_notify_m0(1) = clave_casa_apertura_m0_nt_m0
                                    parametros_group_sms_mail_notify_m0(2) = clave_part_apertura_m0_nt_m0
                                    parametros_group_sms_mail_notify_m0(3) = codigo_evento_nt_m0
                                    parametros_group_sms_mail_notify_m0(4) = num_zona_nt
                                    parametros_group_sms_mail_notify_m0(5) = codigo_SIA_ap_nt_m0
                                    parametros_group_sms_mail_notify_m0(6) = Rs_introd_usr_m0.Fields("nombre").Value.ToString & " - (" & unidad_apertura_m0_nt_m0 & ")"
                                    parametros_group_sms_mail_notify_m0(7) = num_apertura_m0_nt_m0
                                    parametros_group_sms_mail_notify_m0(8) = unidad_apertura_m0_nt_m0
                                    parametros_group_sms_mail_notify_m0(9) = ""
                                    parametros_group_sms_mail_notify_m0(10) = ""
                                    parametros_group_sms_mail_notify_m0(11) = nombres_alarma_apertura_m0(0)
                                    parametros_group_sms_mail_notify_m0(12) = nombres_alarma_apertura_m0(1)
                                    parametros_group_sms_mail_notify_m0(13) = nombres_alarma_apertura_m0(2)
                                    thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(parametros_group_sms_mail_notify_m0)
                                End If

                                ' Ends the search after the first accepted user and skips the
                                ' fallback, going straight to closing the recordset. Later user
                                ' rows are never examined.
                                GoTo fin_apertura_nt
                            End If
                            ' Reached only when us_zn1_id rejected the current row.
                            Rs_introd_usr_m0.MoveNext()
                        Loop
                    End If
                End If
            Catch ex As Exception
                ' After this is logged, execution goes on into the fallback block unless the
                ' user's history entry was already written. A failure during the user search
                ' before that still leads to a history entry built from descrip_evento_nt_m0.
                Err.Clear()
                ' The context tag marks the user-search stage, so this entry can be told apart
                ' from the fallback and outer failures. The values are concatenated as they
                ' arrived.
                Call errors_log(ex.Message, "Servicio Eventos - Module2.0 - AperturaNT - codigo_SIA_ap_nt_m0 - " & cuenta_apertura_m0_nt_m0 & " - " & clave_casa_apertura_m0_nt_m0 & " num_part: " & num_apertura_m0_nt_m0 & " codigo: " & codigo_SIA_ap_nt_m0 & " particion:" & clave_part_apertura_m0_nt_m0 & " descrip: " & descrip_evento_nt_m0)
                If historial_usuario_m0 Then GoTo fin_apertura_nt
            End Try
            ' Fallback for every case not finished above. That covers an id_abonado of length 3 or
            ' more, verifica_evento rejecting the codes, no user row, no row passing us_zn1_id, or
            ' an exception inside the user search before its history entry. The event is recorded
            ' with the panel description in place of a user name.
            Try
                ' Uses the same three-way label choice as the user path, with descrip_evento_nt_m0
                ' in place of the user name; description "Panel" with unit 4 gives "Panel - (4)".
                ' No flag is set and no jump is taken, so every branch falls through to
                ' fin_apertura_nt.
                If fuera_apert(cuenta_apertura_m0_nt_m0, num_apertura_m0_nt_m0) Then
                    If (idioma = "English") Then
                        hist_dat_id_m0({cuenta_apertura_m0_nt_m0, num_apertura_m0_nt_m0, codigo_SIA_ap_nt_m0, "OPENING AFTER HOURS", "2", descrip_evento_nt_m0 & " - (" & unidad_apertura_m0_nt_m0 & ")", clave_casa_apertura_m0_nt_m0, clave_part_apertura_m0_nt_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", num_alarma_apertura_m0_nt_m0, id_alarma_apertura_m0_nt_m0, Nothing})
                    Else
                        hist_dat_id_m0({cuenta_apertura_m0_nt_m0, num_apertura_m0_nt_m0, codigo_SIA_ap_nt_m0, "APERTURA FUERA DE HORARIO", "2", descrip_evento_nt_m0 & " - (" & unidad_apertura_m0_nt_m0 & ")", clave_casa_apertura_m0_nt_m0, clave_part_apertura_m0_nt_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", num_alarma_apertura_m0_nt_m0, id_alarma_apertura_m0_nt_m0, Nothing})
                    End If
                    ' As in the user path, varios_apertura follows the history write and precedes
                    ' the notification thread, so an exception in the history call skips both.
                    Call varios_apertura(cuenta_apertura_m0_nt_m0, num_apertura_m0_nt_m0, clave_casa_apertura_m0_nt_m0, clave_part_apertura_m0_nt_m0)
                    If (idioma = "English") Then
                        Dim parametros_group_sms_mail_notify_m0(14) As String
                        parametros_group_sms_mail_notify_m0(0) = cuenta_apertura_m0_nt_m0
                        parametros_group_sms_mail_notify_m0(1) = clave_casa_apertura_m0_nt_m0
                        parametros_group_sms_mail_notify_m0(2) = clave_part_apertura_m0_nt_m0
                        parametros_group_sms_mail_notify_m0(3) = "OPENING AFTER HOURS"
                        parametros_group_sms_mail_notify_m0(4) = "2"
                        parametros_group_sms_mail_notify_m0(5) = codigo_SIA_ap_nt_m0
                        parametros_group_sms_mail_notify_m0(6) = descrip_evento_nt_m0 & " - (" & unidad_apertura_m0_nt_m0 & ")"
                        parametros_group_sms_mail_notify_m0(7) = num_apertura_m0_nt_m0
                        parametros_group_sms_mail_notify_m0(8) = unidad_apertura_m0_nt_m0
                        parametros_group_sms_mail_notify_m0(9) = ""
                        parametros_group_sms_mail_notify_m0(10) = ""
                        parametros_group_sms_mail_notify_m0(11) = nombres_alarma_apertura_m0(0)
                        parametros_group_sms_mail_notify_m0(12) = nombres_alarma_apertura_m0(1)
                        parametros_group_sms_mail_notify_m0(13) = nombres_alarma_apertura_m0(2)
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(parametros_group_sms_mail_notify_m0)
                    Else
                        Dim parametros_group_sms_mail_notify_m0(14) As String
                        parametros_group_sms_mail_notify_m0(0) = cuenta_apertura_m0_nt_m0
                        parametros_group_sms_mail_notify_m0(1) = clave_casa_apertura_m0_nt_m0
                        parametros_group_sms_mail_notify_m0(2) = clave_part_apertura_m0_nt_m0
                        parametros_group_sms_mail_notify_m0(3) = "APERTURA FUERA DE HORARIO"
                        parametros_group_sms_mail_notify_m0(4) = "2"
                        parametros_group_sms_mail_notify_m0(5) = codigo_SIA_ap_nt_m0
                        parametros_group_sms_mail_notify_m0(6) = descrip_evento_nt_m0 & " - (" & unidad_apertura_m0_nt_m0 & ")"
                        parametros_group_sms_mail_notify_m0(7) = num_apertura_m0_nt_m0
                        parametros_group_sms_mail_notify_m0(8) = unidad_apertura_m0_nt_m0
                        parametros_group_sms_mail_notify_m0(9) = ""
                        parametros_group_sms_mail_notify_m0(10) = ""
                        parametros_group_sms_mail_notify_m0(11) = nombres_alarma_apertura_m0(0)
                        parametros_group_sms_mail_notify_m0(12) = nombres_alarma_apertura_m0(1)
                        parametros_group_sms_mail_notify_m0(13) = nombres_alarma_apertura_m0(2)
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(parametros_group_sms_mail_notify_m0)
                    End If
                ElseIf pasada_apert(cuenta_apertura_m0_nt_m0, num_apertura_m0_nt_m0) Then
                    If (idioma = "English") Then
                        ' Past-hours label with the incoming zone, matching the user-path branch
                        ' apart from the name source.
                        hist_dat_id_m0({cuenta_apertura_m0_nt_m0, num_apertura_m0_nt_m0, codigo_SIA_ap_nt_m0, "OPENING HOURS LAST", num_zona_nt, descrip_evento_nt_m0 & " - (" & unidad_apertura_m0_nt_m0 & ")", clave_casa_apertura_m0_nt_m0, clave_part_apertura_m0_nt_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", num_alarma_apertura_m0_nt_m0, id_alarma_apertura_m0_nt_m0, Nothing})
                    Else
                        hist_dat_id_m0({cuenta_apertura_m0_nt_m0, num_apertura_m0_nt_m0, codigo_SIA_ap_nt_m0, "APERTURA PASADA DE HORARIO", num_zona_nt, descrip_evento_nt_m0 & " - (" & unidad_apertura_m0_nt_m0 & ")", clave_casa_apertura_m0_nt_m0, clave_part_apertura_m0_nt_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", num_alarma_apertura_m0_nt_m0, id_alarma_apertura_m0_nt_m0, Nothing})
                    End If
                    Call varios_apertura(cuenta_apertura_m0_nt_m0, num_apertura_m0_nt_m0, clave_casa_apertura_m0_nt_m0, clave_part_apertura_m0_nt_m0)
                    If (idioma = "English") Then
                        Dim parametros_group_sms_mail_notify_m0(14) As String
                        parametros_group_sms_mail_notify_m0(0) = cuenta_apertura_m0_nt_m0
                        parametros_group_sms_mail_notify_m0(1) = clave_casa_apertura_m0_nt_m0
                        parametros_group_sms_mail_notify_m0(2) = clave_part_apertura_m0_nt_m0
                        parametros_group_sms_mail_notify_m0(3) = "OPENING HOURS LAST"
                        parametros_group_sms_mail_notify_m0(4) = num_zona_nt
                        parametros_group_sms_mail_notify_m0(5) = codigo_SIA_ap_nt_m0
                        parametros_group_sms_mail_notify_m0(6) = descrip_evento_nt_m0 & " - (" & unidad_apertura_m0_nt_m0 & ")"
                        parametros_group_sms_mail_notify_m0(7) = num_apertura_m0_nt_m0
                        parametros_group_sms_mail_notify_m0(8) = unidad_apertura_m0_nt_m0
                        parametros_group_sms_mail_notify_m0(9) = ""
                        parametros_group_sms_mail_notify_m0(10) = ""
                        parametros_group_sms_mail_notify_m0(11) = nombres_alarma_apertura_m0(0)
                        parametros_group_sms_mail_notify_m0(12) = nombres_alarma_apertura_m0(1)
                        parametros_group_sms_mail_notify_m0(13) = nombres_alarma_apertura_m0(2)
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(parametros_group_sms_mail_notify_m0)
                    Else
                        Dim parametros_group_sms_mail_notify_m0(14) As String
                        parametros_group_sms_mail_notify_m0(0) = cuenta_apertura_m0_nt_m0
                        parametros_group_sms_mail_notify_m0(1) = clave_casa_apertura_m0_nt_m0
                        parametros_group_sms_mail_notify_m0(2) = clave_part_apertura_m0_nt_m0
                        parametros_group_sms_mail_notify_m0(3) = "APERTURA PASADA DE HORARIO"
                        parametros_group_sms_mail_notify_m0(4) = num_zona_nt
                        parametros_group_sms_mail_notify_m0(5) = codigo_SIA_ap_nt_m0
                        parametros_group_sms_mail_notify_m0(6) = descrip_evento_nt_m0 & " - (" & unidad_apertura_m0_nt_m0 & ")"
                        parametros_group_sms_mail_notify_m0(7) = num_apertura_m0_nt_m0
                        parametros_group_sms_mail_notify_m0(8) = unidad_apertura_m0_nt_m0
                        parametros_group_sms_mail_notify_m0(9) = ""
                        parametros_group_sms_mail_notify_m0(10) = ""
                        parametros_group_sms_mail_notify_m0(11) = nombres_alarma_apertura_m0(0)
                        parametros_group_sms_mail_notify_m0(12) = nombres_alarma_apertura_m0(1)
                        parametros_group_sms_mail_notify_m0(13) = nombres_alarma_apertura_m0(2)
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(parametros_group_sms_mail_notify_m0)
                    End If
                Else
                    ' Default label taken from the event code. The notification below is again
                    ' shared by both languages.
                    If (idioma = "English") Then
                        hist_dat_id_m0({cuenta_apertura_m0_nt_m0, num_apertura_m0_nt_m0, codigo_SIA_ap_nt_m0, codigo_evento_nt_m0, num_zona_nt, descrip_evento_nt_m0 & " - (" & unidad_apertura_m0_nt_m0 & ")", clave_casa_apertura_m0_nt_m0, clave_part_apertura_m0_nt_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", num_alarma_apertura_m0_nt_m0, id_alarma_apertura_m0_nt_m0, Nothing})
                    Else
                        hist_dat_id_m0({cuenta_apertura_m0_nt_m0, num_apertura_m0_nt_m0, codigo_SIA_ap_nt_m0, codigo_evento_nt_m0, num_zona_nt, descrip_evento_nt_m0 & " - (" & unidad_apertura_m0_nt_m0 & ")", clave_casa_apertura_m0_nt_m0, clave_part_apertura_m0_nt_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", num_alarma_apertura_m0_nt_m0, id_alarma_apertura_m0_nt_m0, Nothing})
                    End If
                    Call varios_apertura(cuenta_apertura_m0_nt_m0, num_apertura_m0_nt_m0, clave_casa_apertura_m0_nt_m0, clave_part_apertura_m0_nt_m0)
                    Dim parametros_group_sms_mail_notify_m0(14) As String
                    parametros_group_sms_mail_notify_m0(0) = cuenta_apertura_m0_nt_m0
                    parametros_group_sms_mail_notify_m0(1) = clave_casa_apertura_m0_nt_m0
                    parametros_group_sms_mail_notify_m0(2) = clave_part_apertura_m0_nt_m0
                    parametros_group_sms_mail_notify_m0(3) = codigo_evento_nt_m0
                    parametros_group_sms_mail_notify_m0(4) = num_zona_nt
                    parametros_group_sms_mail_notify_m0(5) = codigo_SIA_ap_nt_m0
                    parametros_group_sms_mail_notify_m0(6) = descrip_evento_nt_m0 & " - (" & unidad_apertura_m0_nt_m0 & ")"
                    parametros_group_sms_mail_notify_m0(7) = num_apertura_m0_nt_m0
                    parametros_group_sms_mail_notify_m0(8) = unidad_apertura_m0_nt_m0
                    parametros_group_sms_mail_notify_m0(9) = ""
                    parametros_group_sms_mail_notify_m0(10) = ""
                    parametros_group_sms_mail_notify_m0(11) = nombres_alarma_apertura_m0(0)
                    parametros_group_sms_mail_notify_m0(12) = nombres_alarma_apertura_m0(1)
                    parametros_group_sms_mail_notify_m0(13) = nombres_alarma_apertura_m0(2)
                    thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                    thread_sms_whats.Start(parametros_group_sms_mail_notify_m0)
                End If
            Catch ex As Exception
                Err.Clear()
                ' Fallback failures are logged under the "Fuera Apert" tag whichever branch
                ' failed. Nothing is retried, and control continues to the close below.
                Call errors_log(ex.Message, "Servicio Eventos - Module2.0 - AperturaNT - Fuera Apert " & cuenta_apertura_m0_nt_m0 & " - " & clave_casa_apertura_m0_nt_m0 & " num_part: " & num_apertura_m0_nt_m0 & " codigo: " & codigo_SIA_ap_nt_m0 & " particion:" & clave_part_apertura_m0_nt_m0 & " descrip: " & descrip_evento_nt_m0)
            End Try
' The common exit is reached three ways: by the GoTo after a user entry, by the guarded GoTo in
' the inner handler, or by falling out of the fallback.
fin_apertura_nt:
            ' Close runs only on the normal path. If it throws, the outer handler closes again
            ' only while State still reports the recordset open.
            Rs_introd_usr_m0.Close()
        Catch ex As Exception
            ' Catches failures outside the two inner handlers, chiefly the unit substitution, the
            ' Open query and the normal Close. Err.Clear resets the Err object that VB fills when
            ' a Catch takes an exception.
            Err.Clear()
            If Not Rs_introd_usr_m0 Is Nothing Then
                ' A State above 0 means the recordset is not closed, because adStateClosed is 0.
                ' After a failed Open the recordset stays closed, so Close is not called a second
                ' time here.
                If Rs_introd_usr_m0.State > 0 Then
                    Rs_introd_usr_m0.Filter = ""
                    Rs_introd_usr_m0.Close()
                End If
                ' The reference is dropped after closing, and the log call that follows uses only
                ' the unpacked values, never the recordset.
                Rs_introd_usr_m0 = Nothing
            End If
            ' This message carries no stage tag, which separates it from the two inner handlers'
            ' messages about the same account and codes.
            Call errors_log(ex.Message, "Servicio Eventos - Module2.0 - AperturaNT - " & cuenta_apertura_m0_nt_m0 & " - " & clave_casa_apertura_m0_nt_m0 & " num_part: " & num_apertura_m0_nt_m0 & " codigo: " & codigo_SIA_ap_nt_m0 & " particion:" & clave_part_apertura_m0_nt_m0 & " descrip: " & descrip_evento_nt_m0)
        End Try
    End Sub

End Module
