' Handles one incoming opening event. It unpacks a 16-item array, reads the account's users for
' the reported area, and classifies the opening with fuera_apert and pasada_apert as after hours,
' as late, or under the event's own text. Each classified event goes to temp_dat_id_m2, or, when
' deshabilita_est has a row for descrip_event_v, to hist_dat_id with an automatic-dispatch note.
' After either path, varios_apertura is called and verify_group_sms_mail_notify starts on a new
' thread. The first user that passes us_zn1_id is named in the event; if no user is processed, the
' same steps run again under the area text, with English or Spanish labels chosen by idioma.
Imports ADODB

Partial Module Module2_2

    ''' <summary>
    ''' Expects at least 16 items at fixed positions 0-15. The unpacking lines below sit outside the
    ''' Try, so a shorter array throws to the caller instead of being logged here. Every item stays
    ''' typed as Object and is used through late binding and string concatenation.
    ''' </summary>
    Private Sub apertura_CID(array_apertura_m2 As Object())

        Dim id_mast = array_apertura_m2(0)
        Dim cod_area = array_apertura_m2(1)
        Dim cod_event = array_apertura_m2(2)
        Dim particion = array_apertura_m2(3)
        Dim tx_evento = array_apertura_m2(4)
        Dim tx_zona = array_apertura_m2(5)
        ' area is the label used when no user is processed. It also appears in every errors_log
        ' context written by the inner handlers.
        Dim area = array_apertura_m2(6)
        Dim particion_virtual = array_apertura_m2(7)
        Dim zona_virtual = array_apertura_m2(8)
        Dim descrip_event_v = array_apertura_m2(9)
        Dim evento_virtual = array_apertura_m2(10)
        Dim cod_monitor = array_apertura_m2(11)
        Dim imei_id = array_apertura_m2(12)
        Dim contacto_id = array_apertura_m2(13)
        ' dato_adic is only measured to gate the user loop. Its content is never stored or sent.
        Dim dato_adic = array_apertura_m2(14)
        ' operador_id is used only to replace particion when particion reads as zero.
        Dim operador_id = array_apertura_m2(15)

        Dim rs_usuarios As New ADODB.Recordset
        ' Declared with upper bound 3, so it has four slots. Slots 0-2 are set to empty strings
        ' and passed unchanged as positions 11-13 of every notification array; nothing in this
        ' method fills them.
        Dim grupos_imei_contact_time(3) As String
        grupos_imei_contact_time(0) = ""
        grupos_imei_contact_time(1) = ""
        grupos_imei_contact_time(2) = ""
        ' Set as soon as a matching user's event has been stored. While it stays False, the block
        ' after the inner Try runs and reports the event under the area text instead of a user
        ' name.
        Dim usuario_procesado As Boolean = False
        ' Holds whichever deshabilita_est recordset was opened last, so each catch block can close
        ' it if an exception hits between its Open and its Close. It is reassigned right before
        ' every Open.
        Dim rs_deshabilita_abierto As ADODB.Recordset = Nothing

        ' The outer Try catches failures in the partition substitution, the usuarios query and the
        ' fallback's first fuera_apert call. The user loop and each fallback branch have their own
        ' handlers.
        Try

            ' Val returns 0 for "0", for an empty string, and for text not starting with digits.
            ' For example, particion "0" with operador_id 7 makes particion 7, which then feeds
            ' us_zn1_id and every " - (particion)" label. And evaluates both operands, so
            ' operador_id is compared even when particion is non-zero.
            If Val(particion) = 0 And operador_id > 0 Then
                particion = operador_id
            End If

            rs_usuarios = New ADODB.Recordset
            ' Values are embedded as SQL literals with each single quote doubled, so O'B becomes
            ' 'O''B'. The cursor is dynamic and read-only, and the loop below only reads fields
            ' and moves forward.
            rs_usuarios.Open("select * from usuarios where cuenta_mst = '" & Replace(Convert.ToString(id_mast), "'", "''") & "' and num_part = '" & Replace(Convert.ToString(cod_area), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            ' A failure here is logged and processing goes on. If it happens after an event was
            ' stored, usuario_procesado is already set, so the block below does not store or
            ' notify it again.
            Try
                ' Users are matched only when dato_adic is short (length 0-2; Len of Nothing is 0)
                ' and verifica_evento accepts the code. With three or more characters, or a
                ' rejected code, the loop is skipped and the fallback block reports the event
                ' under area.
                If Len(dato_adic) < 3 Then
                    If verifica_evento(cod_event, tx_evento) Then
                        ' Walks users until the first one for which us_zn1_id accepts particion.
                        ' That user is used and Exit While ends the loop, so later users are not
                        ' examined. If none matches, the cursor reaches EOF and usuario_procesado
                        ' stays False.
                        While Not rs_usuarios.EOF
                            If (us_zn1_id(rs_usuarios.Fields("usr").Value.ToString, particion)) Then
                                ' fuera_apert is checked first, so an opening that both checks
                                ' would flag is reported as after hours. pasada_apert is consulted
                                ' only when fuera_apert returns False.
                                If fuera_apert(id_mast, cod_area) Then
                                    Dim rs_deshabilita_est As New ADODB.Recordset
                                    rs_deshabilita_abierto = rs_deshabilita_est
                                    ' A row in deshabilita_est for descrip_event_v decides the
                                    ' storage path. With no row (EOF) the event is handed to
                                    ' temp_dat_id_m2; with a row it is written through hist_dat_id
                                    ' with a dispatch note instead.
                                    rs_deshabilita_est.Open("select * from deshabilita_est where numero = '" & Replace(Convert.ToString(descrip_event_v), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                    If rs_deshabilita_est.EOF Then
                                        If idioma = "English" Then
                                            ' temp_dat_id_m2 gets 15 slots: account, virtual
                                            ' partition, virtual zone, event text, zone text ("2"
                                            ' for after hours), code label, user label, area
                                            ' number, descrip_event_v, the flag "O", monitor code,
                                            ' imei, contact, an empty string and Nothing. Example:
                                            ' cod_event "A1" with evento_virtual "3" gives "A1 -
                                            ' (3)", and user name "USER1" with particion 5 gives
                                            ' "USER1 - (5)".
                                            temp_dat_id_m2(New String() {id_mast, particion_virtual, zona_virtual, "OPENING AFTER HOURS", "2", cod_event & " - (" & evento_virtual & ")", rs_usuarios.Fields("nombre").Value.ToString & " - (" & particion & ")", cod_area, descrip_event_v, "O", cod_monitor, imei_id, contacto_id, "", Nothing})
                                        Else
                                            temp_dat_id_m2(New String() {id_mast, particion_virtual, zona_virtual, "APERTURA FUERA DE HORARIO", "2", cod_event & " - (" & evento_virtual & ")", rs_usuarios.Fields("nombre").Value.ToString & " - (" & particion & ")", cod_area, descrip_event_v, "O", cod_monitor, imei_id, contacto_id, "", Nothing})
                                        End If
                                        usuario_procesado = True
                                        ' varios_apertura gets the same four arguments on both
                                        ' storage paths and runs before the recordset is closed
                                        ' and the notification starts.
                                        If varios_apertura(id_mast, cod_area, particion_virtual, zona_virtual) Then
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            ' hist_dat_id gets 14 slots in a different order from
                                            ' temp_dat_id_m2: area number and raw event code come
                                            ' second and third. It also gets local time as
                                            ' HH:mm:ss (24-hour, e.g. 14:05:09), local date as
                                            ' dd/MM/yyyy and a fixed note in the chosen language.
                                            ' Converting Now to UTC and back gives the local time
                                            ' again.
                                            hist_dat_id(New String() {id_mast, cod_area, cod_event, "OPENING AFTER HOURS", "2", rs_usuarios.Fields("nombre").Value.ToString & " - (" & particion & ")", particion_virtual, zona_virtual, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", imei_id, contacto_id, Nothing})
                                        Else
                                            hist_dat_id(New String() {id_mast, cod_area, cod_event, "APERTURA FUERA DE HORARIO", "2", rs_usuarios.Fields("nombre").Value.ToString & " - (" & particion & ")", particion_virtual, zona_virtual, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", imei_id, contacto_id, Nothing})
                                        End If
                                        usuario_procesado = True
                                        varios_apertura(id_mast, cod_area, particion_virtual, zona_virtual)
                                    End If
                                    ' Closed on both storage paths before the notification starts.
                                    ' If an exception occurs before this line, the catch block
                                    ' closes it through rs_deshabilita_abierto.
                                    rs_deshabilita_est.Close()
                                    If idioma = "English" Then
                                        ' Each notification runs on a new thread stored in the
                                        ' shared field thread_sms_whats, which each start
                                        ' overwrites, and this method does not wait for it. The
                                        ' array repeats the stored fields but uses the raw
                                        ' cod_event instead of the code label, puts particion in
                                        ' slot 8, then adds two empty strings, the three group
                                        ' slots and Nothing.
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {id_mast, particion_virtual, zona_virtual, "OPENING AFTER HOURS", "2", cod_event, rs_usuarios.Fields("nombre").Value.ToString & " - (" & particion & ")", cod_area, particion, "", "", grupos_imei_contact_time(0), grupos_imei_contact_time(1), grupos_imei_contact_time(2), Nothing})
                                    Else
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {id_mast, particion_virtual, zona_virtual, "APERTURA FUERA DE HORARIO", "2", cod_event, rs_usuarios.Fields("nombre").Value.ToString & " - (" & particion & ")", cod_area, particion, "", "", grupos_imei_contact_time(0), grupos_imei_contact_time(1), grupos_imei_contact_time(2), Nothing})
                                    End If
                                ElseIf pasada_apert(id_mast, cod_area) Then
                                    Dim rs_deshabilita_est5 As New ADODB.Recordset
                                    rs_deshabilita_abierto = rs_deshabilita_est5
                                    rs_deshabilita_est5.Open("select * from deshabilita_est where numero = '" & Replace(Convert.ToString(descrip_event_v), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                    If rs_deshabilita_est5.EOF Then
                                        If idioma = "English" Then
                                            temp_dat_id_m2(New String() {id_mast, particion_virtual, zona_virtual, "OPENING HOURS LAST", tx_zona, cod_event & " - (" & evento_virtual & ")", rs_usuarios.Fields("nombre").Value.ToString & " - (" & particion & ")", cod_area, descrip_event_v, "O", cod_monitor, imei_id, contacto_id, "", Nothing})
                                        Else
                                            temp_dat_id_m2(New String() {id_mast, particion_virtual, zona_virtual, "APERTURA PASADA DE HORARIO", tx_zona, cod_event & " - (" & evento_virtual & ")", rs_usuarios.Fields("nombre").Value.ToString & " - (" & particion & ")", cod_area, descrip_event_v, "O", cod_monitor, imei_id, contacto_id, "", Nothing})
                                        End If
                                        usuario_procesado = True
                                        If varios_apertura(id_mast, cod_area, particion_virtual, zona_virtual) Then
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id(New String() {id_mast, cod_area, cod_event, "OPENING HOURS LAST", tx_zona, rs_usuarios.Fields("nombre").Value.ToString & " - (" & particion & ")", particion_virtual, zona_virtual, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", imei_id, contacto_id, Nothing})
                                        Else
                                            hist_dat_id(New String() {id_mast, cod_area, cod_event, "APERTURA PASADA DE HORARIO", tx_zona, rs_usuarios.Fields("nombre").Value.ToString & " - (" & particion & ")", particion_virtual, zona_virtual, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", imei_id, contacto_id, Nothing})
                                        End If
                                        usuario_procesado = True
                                        varios_apertura(id_mast, cod_area, particion_virtual, zona_virtual)
                                    End If
                                    rs_deshabilita_est5.Close()
                                    If idioma = "English" Then
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {id_mast, particion_virtual, zona_virtual, "OPENING HOURS LAST", "2", cod_event, rs_usuarios.Fields("nombre").Value.ToString & " - (" & particion & ")", cod_area, particion, "", "", grupos_imei_contact_time(0), grupos_imei_contact_time(1), grupos_imei_contact_time(2), Nothing})
                                    Else
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {id_mast, particion_virtual, zona_virtual, "APERTURA PASADA DE HORARIO", "2", cod_event, rs_usuarios.Fields("nombre").Value.ToString & " - (" & particion & ")", cod_area, particion, "", "", grupos_imei_contact_time(0), grupos_imei_contact_time(1), grupos_imei_contact_time(2), Nothing})
                                    End If
                                Else
                                    ' Neither schedule check fired, so the event keeps its own
                                    ' tx_evento and tx_zona. Only the hist_dat_id note depends on
                                    ' idioma, because the event text comes from the input.
                                    Dim rs_deshabilita_est10 As New ADODB.Recordset
                                    rs_deshabilita_abierto = rs_deshabilita_est10
                                    rs_deshabilita_est10.Open("select * from deshabilita_est where numero = '" & Replace(Convert.ToString(descrip_event_v), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                    If rs_deshabilita_est10.EOF Then
                                        temp_dat_id_m2(New String() {id_mast, particion_virtual, zona_virtual, tx_evento, tx_zona, cod_event & " - (" & evento_virtual & ")", rs_usuarios.Fields("nombre").Value.ToString & " - (" & particion & ")", cod_area, descrip_event_v, "O", cod_monitor, imei_id, contacto_id, "", Nothing})
                                        usuario_procesado = True
                                        If varios_apertura(id_mast, cod_area, particion_virtual, zona_virtual) Then
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id(New String() {id_mast, cod_area, cod_event, tx_evento, tx_zona, rs_usuarios.Fields("nombre").Value.ToString & " - (" & particion & ")", particion_virtual, zona_virtual, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", imei_id, contacto_id, Nothing})
                                        Else
                                            hist_dat_id(New String() {id_mast, cod_area, cod_event, tx_evento, tx_zona, rs_usuarios.Fields("nombre").Value.ToString & " - (" & particion & ")", particion_virtual, zona_virtual, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", imei_id, contacto_id, Nothing})
                                        End If
                                        usuario_procesado = True
                                        varios_apertura(id_mast, cod_area, particion_virtual, zona_virtual)
                                    End If
                                    rs_deshabilita_est10.Close()
                                    thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(New String() {id_mast, particion_virtual, zona_virtual, tx_evento, tx_zona, cod_event, rs_usuarios.Fields("nombre").Value.ToString & " - (" & particion & ")", cod_area, particion, "", "", grupos_imei_contact_time(0), grupos_imei_contact_time(1), grupos_imei_contact_time(2), Nothing})
                                End If
                                ' Sets the flag again whichever branch ran, then leaves the loop
                                ' after the first accepted user.
                                usuario_procesado = True
                                Exit While
                            Else
                                ' Only rejected users advance the cursor. The accepted user exits
                                ' above, so the record read for nombre stays current throughout
                                ' its branch.
                                rs_usuarios.MoveNext()
                            End If
                        End While
                    End If

                End If
            Catch ex As Exception
                ' Resets the legacy Err object, closes any deshabilita_est recordset left open,
                ' and logs with tag "aperturaCID 1" joined to id_mast without a separator, so
                ' account 123 logs as "aperturaCID 1123". If the failure came before any event was
                ' stored, for example in us_zn1_id or the deshabilita_est query, usuario_procesado
                ' is still False and the fallback below runs.
                Err.Clear()
                If Not rs_deshabilita_abierto Is Nothing AndAlso rs_deshabilita_abierto.State > ObjectStateEnum.adStateClosed Then rs_deshabilita_abierto.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - aperturaCID 1" & id_mast & " - " & particion_virtual & " num_part: " & cod_area & " codigo: " & cod_event & " particion:" & zona_virtual & " descrip: " & area)
            End Try

            ' Reached when dato_adic is too long, verifica_evento returns False, no user is
            ' accepted, or the loop failed early. The same three-way classification repeats with
            ' area and particion as the label, e.g. area "ZONE A" and particion 2 give "ZONE A -
            ' (2)". usuario_procesado is not set here because nothing later reads it.
            If Not usuario_procesado Then
                ' This fuera_apert call sits outside the branch's own Try. An exception from it
                ' reaches the outer handler, which also writes to the event log and drops
                ' rs_usuarios.
                If fuera_apert(id_mast, cod_area) Then
                    Try
                        Dim rs_deshabilita_est2 As New ADODB.Recordset
                        rs_deshabilita_abierto = rs_deshabilita_est2
                        rs_deshabilita_est2.Open("select * from deshabilita_est where numero = '" & Replace(Convert.ToString(descrip_event_v), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If rs_deshabilita_est2.EOF Then
                            If idioma = "English" Then
                                temp_dat_id_m2(New String() {id_mast, particion_virtual, zona_virtual, "OPENING AFTER HOURS", "2", cod_event & " - (" & evento_virtual & ")", area & " - (" & particion & ")", cod_area, descrip_event_v, "O", cod_monitor, imei_id, contacto_id, "", Nothing})
                            Else
                                temp_dat_id_m2(New String() {id_mast, particion_virtual, zona_virtual, "APERTURA FUERA DE HORARIO", "2", cod_event & " - (" & evento_virtual & ")", area & " - (" & particion & ")", cod_area, descrip_event_v, "O", cod_monitor, imei_id, contacto_id, "", Nothing})
                            End If
                            ' After-hours fallback: the same temp_dat_id_m2 layout as the per-user
                            ' branch, with the area label in slot 6 and "2" as zone text.
                            If varios_apertura(id_mast, cod_area, particion_virtual, zona_virtual) Then
                            End If
                        Else
                            If idioma = "English" Then
                                hist_dat_id(New String() {id_mast, cod_area, cod_event, "OPENING AFTER HOURS", "2", area & " - (" & particion & ")", particion_virtual, zona_virtual, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", imei_id, contacto_id, Nothing})
                            Else
                                hist_dat_id(New String() {id_mast, cod_area, cod_event, "APERTURA FUERA DE HORARIO", "2", area & " - (" & particion & ")", particion_virtual, zona_virtual, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", imei_id, contacto_id, Nothing})
                            End If
                            varios_apertura(id_mast, cod_area, particion_virtual, zona_virtual)
                        End If
                        rs_deshabilita_est2.Close()

                        If idioma = "English" Then
                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            ' Same 15-slot notification layout as the per-user branches, with the
                            ' area label in place of the user name.
                            thread_sms_whats.Start(New String() {id_mast, particion_virtual, zona_virtual, "OPENING AFTER HOURS", "2", cod_event, area & " - (" & particion & ")", cod_area, particion, "", "", grupos_imei_contact_time(0), grupos_imei_contact_time(1), grupos_imei_contact_time(2), Nothing})
                        Else
                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(New String() {id_mast, particion_virtual, zona_virtual, "APERTURA FUERA DE HORARIO", "2", cod_event, area & " - (" & particion & ")", cod_area, particion, "", "", grupos_imei_contact_time(0), grupos_imei_contact_time(1), grupos_imei_contact_time(2), Nothing})
                        End If
                    Catch ex As Exception
                        Err.Clear()
                        If Not rs_deshabilita_abierto Is Nothing AndAlso rs_deshabilita_abierto.State > ObjectStateEnum.adStateClosed Then rs_deshabilita_abierto.Close()
                        ' Tag 2 in the log context marks failures in the after-hours fallback.
                        errors_log(ex.Message, "Servicio Eventos - Module2.2 - aperturaCID 2" & id_mast & " - " & particion_virtual & " num_part: " & cod_area & " codigo: " & cod_event & " particion:" & zona_virtual & " descrip: " & area)
                    End Try
                Else
                    ' Here pasada_apert is inside the Try, so its failures are logged with tag 3
                    ' rather than reaching the outer handler.
                    Try
                        If pasada_apert(id_mast, cod_area) Then
                            Dim rs_deshabilita_est3 As New ADODB.Recordset
                            rs_deshabilita_abierto = rs_deshabilita_est3
                            rs_deshabilita_est3.Open("select * from deshabilita_est where numero = '" & Replace(Convert.ToString(descrip_event_v), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            If rs_deshabilita_est3.EOF Then
                                If idioma = "English" Then
                                    temp_dat_id_m2(New String() {id_mast, particion_virtual, zona_virtual, "OPENING HOURS LAST", tx_zona, cod_event & " - (" & evento_virtual & ")", area & " - (" & particion & ")", cod_area, descrip_event_v, "O", cod_monitor, imei_id, contacto_id, "", Nothing})
                                Else
                                    temp_dat_id_m2(New String() {id_mast, particion_virtual, zona_virtual, "APERTURA PASADA DE HORARIO", tx_zona, cod_event & " - (" & evento_virtual & ")", area & " - (" & particion & ")", cod_area, descrip_event_v, "O", cod_monitor, imei_id, contacto_id, "", Nothing})
                                End If
                                If varios_apertura(id_mast, cod_area, particion_virtual, zona_virtual) Then
                                End If
                            Else
                                If idioma = "English" Then
                                    hist_dat_id(New String() {id_mast, cod_area, cod_event, "OPENING HOURS LAST", tx_zona, area & " - (" & particion & ")", particion_virtual, zona_virtual, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", imei_id, contacto_id, Nothing})
                                Else
                                    hist_dat_id(New String() {id_mast, cod_area, cod_event, "APERTURA PASADA DE HORARIO", tx_zona, area & " - (" & particion & ")", particion_virtual, zona_virtual, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", imei_id, contacto_id, Nothing})
                                End If
                                varios_apertura(id_mast, cod_area, particion_virtual, zona_virtual)
                            End If
                            rs_deshabilita_est3.Close()
                            If idioma = "English" Then
                                thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(New String() {id_mast, particion_virtual, zona_virtual, "OPENING HOURS LAST", tx_zona, cod_event, area & " - (" & particion & ")", cod_area, particion, "", "", grupos_imei_contact_time(0), grupos_imei_contact_time(1), grupos_imei_contact_time(2), Nothing})
                            Else
                                thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(New String() {id_mast, particion_virtual, zona_virtual, "APERTURA PASADA DE HORARIO", tx_zona, cod_event, area & " - (" & particion & ")", cod_area, particion, "", "", grupos_imei_contact_time(0), grupos_imei_contact_time(1), grupos_imei_contact_time(2), Nothing})
                            End If
                        Else
                            Dim rs_deshabilita_est4 As New ADODB.Recordset
                            rs_deshabilita_abierto = rs_deshabilita_est4
                            rs_deshabilita_est4.Open("select * from deshabilita_est where numero = '" & Replace(Convert.ToString(descrip_event_v), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            If rs_deshabilita_est4.EOF Then
                                ' When no schedule check fires, the input event and zone text are
                                ' stored unchanged under the area label.
                                temp_dat_id_m2(New String() {id_mast, particion_virtual, zona_virtual, tx_evento, tx_zona, cod_event & " - (" & evento_virtual & ")", area & " - (" & particion & ")", cod_area, descrip_event_v, "O", cod_monitor, imei_id, contacto_id, "", Nothing})

                                If varios_apertura(id_mast, cod_area, particion_virtual, zona_virtual) Then
                                End If
                            Else
                                If idioma = "English" Then
                                    hist_dat_id(New String() {id_mast, cod_area, cod_event, tx_evento, tx_zona, area & " - (" & particion & ")", particion_virtual, zona_virtual, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", imei_id, contacto_id, Nothing})
                                Else
                                    hist_dat_id(New String() {id_mast, cod_area, cod_event, tx_evento, tx_zona, area & " - (" & particion & ")", particion_virtual, zona_virtual, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", imei_id, contacto_id, Nothing})
                                End If
                                varios_apertura(id_mast, cod_area, particion_virtual, zona_virtual)
                            End If
                            rs_deshabilita_est4.Close()
                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(New String() {id_mast, particion_virtual, zona_virtual, tx_evento, tx_zona, cod_event, area & " - (" & particion & ")", cod_area, particion, "", "", grupos_imei_contact_time(0), grupos_imei_contact_time(1), grupos_imei_contact_time(2), Nothing})
                        End If
                    Catch ex As Exception
                        Err.Clear()
                        If Not rs_deshabilita_abierto Is Nothing AndAlso rs_deshabilita_abierto.State > ObjectStateEnum.adStateClosed Then rs_deshabilita_abierto.Close()
                        errors_log(ex.Message, "Servicio Eventos - Module2.2 - aperturaCID 3" & id_mast & " - " & particion_virtual & " num_part: " & cod_area & " codigo: " & cod_event & " particion:" & zona_virtual & " descrip: " & area)
                    End Try
                End If
            End If
            ' Reached only when nothing escaped to the outer handler. Failures inside the loop and
            ' the fallback branches are caught locally, so this Close normally runs.
            rs_usuarios.Close()

        Catch ex As Exception
            Err.Clear()
            ' rs_usuarios may still be unopened if the failure came from the partition
            ' substitution, so State is checked before Close.
            If Not rs_usuarios Is Nothing Then
                If rs_usuarios.State > ObjectStateEnum.adStateClosed Then
                    ' Any filter is cleared before closing. The variable is then set to Nothing,
                    ' so the recordset cannot be reused later in this method.
                    rs_usuarios.Filter = ""
                    rs_usuarios.Close()
                End If
                rs_usuarios = Nothing
            End If
            ' Unlike the inner handlers, this one also writes to eventlog_control, recording only
            ' the event code.
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - apertura_CID")
            eventlog_control.WriteEntry("Module2.2 - apertura_CID " & cod_event)
        End Try

    End Sub

End Module
