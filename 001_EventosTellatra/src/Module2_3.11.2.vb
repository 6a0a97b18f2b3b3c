' Handles an opening event for an alarm account. apertura_CID unpacks a 16-element event array and
' reads the account's rows from usuarios. When verifica_evento accepts the event and a user
' matches the zone, it classifies the opening as after hours (fuera_apert), past hours
' (pasada_apert) or ordinary, and that choice sets the description. A lookup of the event's
' usuario in deshabilita_est then decides where the event goes: temp_dat_id_m3 writes it to the
' pending queue, or hist_dat_id writes it straight to history with an automatic-dispatch note.
' varios_apertura runs after either write, and a new thread runs verifica_group_sms_mail_notify.
' When no user branch completes, a fallback repeats the same classification and labels the event
' with zona_t; errors are logged and not rethrown.
Imports System.Threading
Imports System.ServiceProcess
Imports System.Data.SqlClient
Imports ADODB

Partial Module Module2_3


    ''' <summary>
    ''' array_apertura_m3 must hold at least 16 entries in the order unpacked below. The unpacking
    ''' runs before the outer Try, so a shorter array throws IndexOutOfRangeException straight to
    ''' the caller.
    ''' </summary>
    Private Sub apertura_CID(ByVal array_apertura_m3 As Object())
        Dim cuenta, num_part, codigo, particion, zona, num_evento, zona_t, usuario, grupo, part_t, vieja, sintax As Object
        Dim cadena_v, ultimo_dato, dato_aux As Object
        ' Slots 0 to 2 of c_zona are set to empty strings and passed unchanged in every
        ' notification array; nothing in this method fills them.
        Dim c_zona(3) As String, existe As Boolean
        Dim rs As New ADODB.Recordset
        Dim rs_tz As ADODB.Recordset
        Dim fecha_actual As Date
        ' Marks that the user loop has written a record for this event; it decides, after the
        ' inner Try, whether the zona_t fallback runs.
        Dim atendido As Boolean = False
        cuenta = array_apertura_m3(0)
        num_part = array_apertura_m3(1)
        codigo = array_apertura_m3(2)
        zona = array_apertura_m3(3)
        particion = array_apertura_m3(4)
        grupo = array_apertura_m3(5)
        zona_t = array_apertura_m3(6)
        part_t = array_apertura_m3(7)
        num_evento = array_apertura_m3(8)
        usuario = array_apertura_m3(9)
        sintax = array_apertura_m3(10)
        cadena_v = array_apertura_m3(11)
        ultimo_dato = array_apertura_m3(12)
        dato_aux = array_apertura_m3(13)
        vieja = array_apertura_m3(14)
        ' Index 15 is used only as a replacement zone when the received zone is zero.
        Dim nuev_part
        nuev_part = array_apertura_m3(15)
        c_zona(0) = ""
        c_zona(1) = ""
        c_zona(2) = ""
        Try
            ' Val returns 0 for "0", "000", empty or non-numeric text, so any of these is replaced
            ' when nuev_part is positive. For example, zona "000" with nuev_part 4 becomes 4,
            ' which then drives the user match and appears in every description. And evaluates
            ' both sides.
            If Val(zona) = 0 And nuev_part > 0 Then
                zona = nuev_part
            End If

            rs = New ADODB.Recordset
            ' Opens every user of the account and partition as a read-only set. It stays open
            ' until the normal close near the end, because the matching row's nombre is read while
            ' the cursor rests on it.
            rs.Open("select * from usuarios where cuenta_mst = '" & sql_texto(cuenta) & "' and num_part = '" & sql_texto(num_part) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            Try


                ' Len of Nothing is 0, so a missing vieja enters the user search. A value of three
                ' or more characters, such as "123", skips it and leaves atendido False, so only
                ' the zona_t fallback writes a record.
                If Len(vieja) < 3 Then

                    Dim exist_grp As Boolean
                    ' A False result skips the user search entirely, so the event falls through to
                    ' the fallback below.
                    exist_grp = verifica_evento(codigo, particion)

                    If exist_grp = True Then

                        ' An empty user set never enters the loop, so atendido stays False and the
                        ' fallback handles the event.
                        While Not rs.EOF

                            ' The first row that us_zn1_id accepts for this zone supplies the name
                            ' in every description, as "nombre - (zona)".
                            If us_zn1_id(rs.Fields("usr").Value.ToString, zona) = True Then

                                ' The after-hours test comes first, and pasada_apert is asked only
                                ' when it returns False. An event that satisfies both is therefore
                                ' labelled after hours.
                                If fuera_apert(cuenta, num_part) = True Then
                                    rs_tz = New ADODB.Recordset
                                    ' A row for the event's usuario in deshabilita_est sends the
                                    ' event straight to history instead of the pending queue. The
                                    ' value passes through sql_texto so quotes cannot break the
                                    ' literal.
                                    rs_tz.Open("select * from deshabilita_est where numero = '" & sql_texto(usuario) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                    ' EOF right after Open means no deshabilita_est row matched,
                                    ' so the event is queued as pending.
                                    If rs_tz.EOF = True Then
                                        If idioma = "English" Then
                                            ' Pending record with status "O" and group fixed at
                                            ' "2" for the after-hours case. The event text joins
                                            ' codigo and sintax, so codigo 401 with sintax "CL"
                                            ' reads "401 - (CL)".
                                            temp_dat_id_m3({cuenta, part_t, num_evento, "OPENING AFTER HOURS", "2", (codigo & " - (" & sintax & ")"), (rs.Fields("nombre").Value.ToString & " - (" & zona & ")"), num_part, usuario, "O", cadena_v, ultimo_dato, dato_aux, "", Nothing})
                                        Else
                                            temp_dat_id_m3({cuenta, part_t, num_evento, "APERTURA FUERA DE HORARIO", "2", (codigo & " - (" & sintax & ")"), (rs.Fields("nombre").Value.ToString & " - (" & zona & ")"), num_part, usuario, "O", cadena_v, ultimo_dato, dato_aux, "", Nothing})
                                        End If

                                        ' Set right after the write so that a later failure in
                                        ' this branch, caught below, does not lead the fallback to
                                        ' write a second record.
                                        atendido = True
                                        ' The Boolean result is not used; the call acts only
                                        ' through its side effects, like the plain call in the
                                        ' history branch.
                                        If varios_apertura(cuenta, num_part, part_t, num_evento) = True Then
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            ' History record stamped with the current local time
                                            ' as "HH:mm:ss" and date as "dd/MM/yyyy".
                                            ' ToUniversalTime followed by ToLocalTime returns to
                                            ' local time. The fixed note follows the language in
                                            ' idioma.
                                            hist_dat_id({cuenta, num_part, codigo, "OPENING AFTER HOURS", "2", (rs.Fields("nombre").Value.ToString & " - (" & zona & ")"), part_t, num_evento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", ultimo_dato, dato_aux, Nothing})
                                        Else
                                            hist_dat_id({cuenta, num_part, codigo, "APERTURA FUERA DE HORARIO", "2", (rs.Fields("nombre").Value.ToString & " - (" & zona & ")"), part_t, num_evento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", ultimo_dato, dato_aux, Nothing})
                                        End If

                                        atendido = True
                                        varios_apertura(cuenta, num_part, part_t, num_evento)
                                    End If
                                    ' Closed before the notification starts. The same variable is
                                    ' reopened in the other branches and the fallback, and the
                                    ' catch closes it if it is still open.
                                    rs_tz.Close()
                                    If idioma = "English" Then
                                        ' A notification is sent whether the record went to
                                        ' pending or to history. Each event starts its own thread;
                                        ' thread_sms_whats keeps only the latest one, and earlier
                                        ' threads run on independently. Object values become
                                        ' String elements of the array, which ends in Nothing.
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {cuenta, part_t, num_evento, "OPENING AFTER HOURS", "2", codigo, (rs.Fields("nombre").Value.ToString & " - (" & zona & ")"), num_part, zona, "", "", c_zona(0), c_zona(1), c_zona(2), Nothing})
                                    Else
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {cuenta, part_t, num_evento, "APERTURA FUERA DE HORARIO", "2", codigo, (rs.Fields("nombre").Value.ToString & " - (" & zona & ")"), num_part, zona, "", "", c_zona(0), c_zona(1), c_zona(2), Nothing})
                                    End If

                                ElseIf pasada_apert(cuenta, num_part) = True Then
                                    ' Past-hours case: same flow as after hours, but the record
                                    ' carries grupo instead of the fixed "2".
                                    rs_tz = New ADODB.Recordset
                                    rs_tz.Open("select * from deshabilita_est where numero = '" & sql_texto(usuario) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                    If rs_tz.EOF = True Then
                                        If idioma = "English" Then
                                            temp_dat_id_m3({cuenta, part_t, num_evento, "OPENING HOURS LAST", grupo, (codigo & " - (" & sintax & ")"), (rs.Fields("nombre").Value.ToString & " - (" & zona & ")"), num_part, usuario, "O", cadena_v, ultimo_dato, dato_aux, "", Nothing})
                                        Else
                                            temp_dat_id_m3({cuenta, part_t, num_evento, "APERTURA PASADA DE HORARIO", grupo, (codigo & " - (" & sintax & ")"), (rs.Fields("nombre").Value.ToString & " - (" & zona & ")"), num_part, usuario, "O", cadena_v, ultimo_dato, dato_aux, "", Nothing})
                                        End If

                                        atendido = True
                                        If varios_apertura(cuenta, num_part, part_t, num_evento) = True Then
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id({cuenta, num_part, codigo, "OPENING HOURS LAST", grupo, (rs.Fields("nombre").Value.ToString & " - (" & zona & ")"), part_t, num_evento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", ultimo_dato, dato_aux, Nothing})
                                        Else
                                            hist_dat_id({cuenta, num_part, codigo, "APERTURA PASADA DE HORARIO", grupo, (rs.Fields("nombre").Value.ToString & " - (" & zona & ")"), part_t, num_evento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", ultimo_dato, dato_aux, Nothing})
                                        End If

                                        atendido = True
                                        varios_apertura(cuenta, num_part, part_t, num_evento)
                                    End If
                                    rs_tz.Close()
                                    If idioma = "English" Then
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        ' The notification in this branch carries "2" in the group
                                        ' slot, while the record above carries grupo.
                                        thread_sms_whats.Start(New String() {cuenta, part_t, num_evento, "OPENING HOURS LAST", "2", codigo, (rs.Fields("nombre").Value.ToString & " - (" & zona & ")"), num_part, zona, "", "", c_zona(0), c_zona(1), c_zona(2), Nothing})
                                    Else
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {cuenta, part_t, num_evento, "APERTURA PASADA DE HORARIO", "2", codigo, (rs.Fields("nombre").Value.ToString & " - (" & zona & ")"), num_part, zona, "", "", c_zona(0), c_zona(1), c_zona(2), Nothing})
                                    End If
                                Else
                                    ' Neither hours check applied: the description slot gets
                                    ' particion (array index 4) and the group slot gets grupo,
                                    ' with no language switch.
                                    rs_tz = New ADODB.Recordset
                                    rs_tz.Open("select * from deshabilita_est where numero = '" & sql_texto(usuario) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                    If rs_tz.EOF = True Then
                                        ' The description comes from the event data, so one call
                                        ' serves both languages.
                                        temp_dat_id_m3({cuenta, part_t, num_evento, particion, grupo, (codigo & " - (" & sintax & ")"), (rs.Fields("nombre").Value.ToString & " - (" & zona & ")"), num_part, usuario, "O", cadena_v, ultimo_dato, dato_aux, "", Nothing})
                                        atendido = True
                                        If varios_apertura(cuenta, num_part, part_t, num_evento) = True Then
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id({cuenta, num_part, codigo, particion, grupo, (rs.Fields("nombre").Value.ToString & " - (" & zona & ")"), part_t, num_evento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", ultimo_dato, dato_aux, Nothing})
                                        Else
                                            hist_dat_id({cuenta, num_part, codigo, particion, grupo, (rs.Fields("nombre").Value.ToString & " - (" & zona & ")"), part_t, num_evento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", ultimo_dato, dato_aux, Nothing})
                                        End If

                                        atendido = True
                                        varios_apertura(cuenta, num_part, part_t, num_evento)
                                    End If

                                    rs_tz.Close()
                                    ' This notification also uses particion and grupo, matching
                                    ' the record written above.
                                    thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(New String() {cuenta, part_t, num_evento, particion, grupo, codigo, (rs.Fields("nombre").Value.ToString & " - (" & zona & ")"), num_part, zona, "", "", c_zona(0), c_zona(1), c_zona(2), Nothing})

                                End If

                                ' Reached only after the whole branch has succeeded. Exit While
                                ' ensures only the first matching user produces a record and a
                                ' notification.
                                atendido = True
                                Exit While
                            End If

                            ' Advances only on a non-matching row, since a match leaves the loop
                            ' above.
                            rs.MoveNext()
                        End While

                    End If

                End If

            Catch ex As Exception

                ' The error is logged and swallowed so that processing continues. atendido is set as
                ' soon as a record is written, so the fallback runs only when the failure came
                ' before that.
                Err.Clear()
                ' State above 0 means the recordset is open, because adStateClosed is 0. rs_tz is
                ' Nothing when the failure came before its first Open.
                If rs_tz IsNot Nothing AndAlso rs_tz.State > 0 Then rs_tz.Close()
                ' The tag "1" is appended to cuenta with no space; tags 1, 2 and 3 show which Try
                ' failed. The "particion" label is followed by num_evento.
                errors_log(ex.Message, "Servicio Eventos - Module2.3 - aperturaCID 1" & cuenta & " - " & part_t & " num_part: " & num_part & " codigo: " & codigo & " particion:" & num_evento & " descrip: " & zona_t)
            End Try

            ' Runs when vieja has three or more characters, when verifica_evento returns False,
            ' when no user matches the zone, or when the loop failed before writing a record.
            If atendido = False Then
                ' Same priority as the loop, with after hours first. This call sits outside the
                ' inner Try, so if it throws, the outer catch handles it.
                If fuera_apert(cuenta, num_part) = True Then
                    Try

                        ' Fresh lookup: any rs_tz opened in the loop was closed by now, either
                        ' normally or by the catch.
                        rs_tz = New ADODB.Recordset
                        rs_tz.Open("select * from deshabilita_est where numero = '" & sql_texto(usuario) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If rs_tz.EOF = True Then
                            If idioma = "English" Then
                                ' zona_t replaces the user name in the label, so zona_t "Front
                                ' door" with zona 3 reads "Front door - (3)".
                                temp_dat_id_m3({cuenta, part_t, num_evento, "OPENING AFTER HOURS", "2", (codigo & " - (" & sintax & ")"), (zona_t & " - (" & zona & ")"), num_part, usuario, "O", cadena_v, ultimo_dato, dato_aux, "", Nothing})
                            Else
                                temp_dat_id_m3({cuenta, part_t, num_evento, "APERTURA FUERA DE HORARIO", "2", (codigo & " - (" & sintax & ")"), (zona_t & " - (" & zona & ")"), num_part, usuario, "O", cadena_v, ultimo_dato, dato_aux, "", Nothing})
                            End If

                            If varios_apertura(cuenta, num_part, part_t, num_evento) = True Then
                            End If
                        Else
                            If idioma = "English" Then
                                hist_dat_id({cuenta, num_part, codigo, "OPENING AFTER HOURS", "2", (zona_t & " - (" & zona & ")"), part_t, num_evento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", ultimo_dato, dato_aux, Nothing})
                            Else
                                hist_dat_id({cuenta, num_part, codigo, "APERTURA FUERA DE HORARIO", "2", (zona_t & " - (" & zona & ")"), part_t, num_evento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", ultimo_dato, dato_aux, Nothing})
                            End If

                            ' atendido is not set in the fallback, because nothing reads it after
                            ' this point.
                            varios_apertura(cuenta, num_part, part_t, num_evento)
                        End If
                        rs_tz.Close()

                        ' After-hours fallback notification with group "2", the same group as the
                        ' record above.
                        If idioma = "English" Then
                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(New String() {cuenta, part_t, num_evento, "OPENING AFTER HOURS", "2", codigo, (zona_t & " - (" & zona & ")"), num_part, zona, "", "", c_zona(0), c_zona(1), c_zona(2), Nothing})
                        Else
                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(New String() {cuenta, part_t, num_evento, "APERTURA FUERA DE HORARIO", "2", codigo, (zona_t & " - (" & zona & ")"), num_part, zona, "", "", c_zona(0), c_zona(1), c_zona(2), Nothing})
                        End If
                    Catch ex As Exception

                        Err.Clear()
                        If rs_tz IsNot Nothing AndAlso rs_tz.State > 0 Then rs_tz.Close()
                        errors_log(ex.Message, "Servicio Eventos - Module2.3 - aperturaCID 2" & cuenta & " - " & part_t & " num_part: " & num_part & " codigo: " & codigo & " particion:" & num_evento & " descrip: " & zona_t)
                    End Try
                Else
                    Try
                        ' Unlike fuera_apert above, this check sits inside the inner Try, so its
                        ' failure is logged with tag 3 and the method goes on to close rs.
                        If pasada_apert(cuenta, num_part) = True Then
                            rs_tz = New ADODB.Recordset
                            rs_tz.Open("select * from deshabilita_est where numero = '" & sql_texto(usuario) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            If rs_tz.EOF = True Then
                                If idioma = "English" Then
                                    ' Past-hours fallback record: grupo in the group slot and
                                    ' zona_t in the label.
                                    temp_dat_id_m3({cuenta, part_t, num_evento, "OPENING HOURS LAST", grupo, (codigo & " - (" & sintax & ")"), (zona_t & " - (" & zona & ")"), num_part, usuario, "O", cadena_v, ultimo_dato, dato_aux, "", Nothing})
                                Else
                                    temp_dat_id_m3({cuenta, part_t, num_evento, "APERTURA PASADA DE HORARIO", grupo, (codigo & " - (" & sintax & ")"), (zona_t & " - (" & zona & ")"), num_part, usuario, "O", cadena_v, ultimo_dato, dato_aux, "", Nothing})
                                End If

                                If varios_apertura(cuenta, num_part, part_t, num_evento) = True Then
                                End If
                            Else
                                If idioma = "English" Then
                                    hist_dat_id({cuenta, num_part, codigo, "OPENING HOURS LAST", grupo, (zona_t & " - (" & zona & ")"), part_t, num_evento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", ultimo_dato, dato_aux, Nothing})
                                Else
                                    hist_dat_id({cuenta, num_part, codigo, "APERTURA PASADA DE HORARIO", grupo, (zona_t & " - (" & zona & ")"), part_t, num_evento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", ultimo_dato, dato_aux, Nothing})
                                End If

                                varios_apertura(cuenta, num_part, part_t, num_evento)
                            End If

                            rs_tz.Close()
                            If idioma = "English" Then
                                thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                ' Here the notification carries grupo, the same as the fallback
                                ' record.
                                thread_sms_whats.Start(New String() {cuenta, part_t, num_evento, "OPENING HOURS LAST", grupo, codigo, (zona_t & " - (" & zona & ")"), num_part, zona, "", "", c_zona(0), c_zona(1), c_zona(2), Nothing})
                            Else
                                thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(New String() {cuenta, part_t, num_evento, "APERTURA PASADA DE HORARIO", grupo, codigo, (zona_t & " - (" & zona & ")"), num_part, zona, "", "", c_zona(0), c_zona(1), c_zona(2), Nothing})
                            End If
                        Else
                            ' Ordinary fallback: the description comes from particion, as in the
                            ' loop's final branch.
                            rs_tz = New ADODB.Recordset
                            rs_tz.Open("select * from deshabilita_est where numero = '" & sql_texto(usuario) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            If rs_tz.EOF = True Then
                                ' Pending record labelled with zona_t; the result of
                                ' varios_apertura below is not used.
                                temp_dat_id_m3({cuenta, part_t, num_evento, particion, grupo, (codigo & " - (" & sintax & ")"), (zona_t & " - (" & zona & ")"), num_part, usuario, "O", cadena_v, ultimo_dato, dato_aux, "", Nothing})
                                If varios_apertura(cuenta, num_part, part_t, num_evento) = True Then
                                End If
                            Else
                                If idioma = "English" Then
                                    hist_dat_id({cuenta, num_part, codigo, particion, grupo, (zona_t & " - (" & zona & ")"), part_t, num_evento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", ultimo_dato, dato_aux, Nothing})
                                Else
                                    hist_dat_id({cuenta, num_part, codigo, particion, grupo, (zona_t & " - (" & zona & ")"), part_t, num_evento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", ultimo_dato, dato_aux, Nothing})
                                End If

                                varios_apertura(cuenta, num_part, part_t, num_evento)
                            End If
                            rs_tz.Close()
                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            ' Notification with particion and grupo, sent whether the event went
                            ' to pending or to history.
                            thread_sms_whats.Start(New String() {cuenta, part_t, num_evento, particion, grupo, codigo, (zona_t & " - (" & zona & ")"), num_part, zona, "", "", c_zona(0), c_zona(1), c_zona(2), Nothing})

                        End If
                    Catch ex As Exception

                        Err.Clear()
                        If rs_tz IsNot Nothing AndAlso rs_tz.State > 0 Then rs_tz.Close()
                        errors_log(ex.Message, "Servicio Eventos - Module2.3 - aperturaCID 3" & cuenta & " - " & part_t & " num_part: " & num_part & " codigo: " & codigo & " particion:" & num_evento & " descrip: " & zona_t)

                    End Try
                End If
            End If

            ' Closed only on the normal path; if anything before it throws, the outer catch closes
            ' it.
            rs.Close()
        Catch ex As Exception

            Err.Clear()
            ' rs is created at its declaration and again before the query, so it is normally not
            ' Nothing here; the check guards the Close.
            If rs IsNot Nothing Then
                If rs.State > 0 Then
                    ' Filter is cleared before Close and the reference is released.
                    rs.Filter = ""
                    rs.Close()
                End If
                rs = Nothing
            End If
            ' Unlike the inner catches, this log names only the method, without the event fields.
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - apertura_CID")
            ' The Windows event log gets just the method name and codigo, next to the fuller
            ' errors_log entry.
            eventlog_control.WriteEntry("Module2.3 - apertura_CID " & codigo)
        End Try


    End Sub

    ''' <summary>
    ''' Appending "" turns Nothing into an empty string before CStr. Each single quote is then
    ''' doubled so the value stays inside its quoted SQL literal, so it's becomes it''s.
    ''' </summary>
    Private Function sql_texto(ByVal valor As Object) As String
        Return Replace(CStr(valor & ""), "'", "''")
    End Function

End Module
