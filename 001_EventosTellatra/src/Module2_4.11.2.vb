' Handles one opening event for an account and partition. It unpacks the sixteen-element input
' array and scans the usuarios rows for that account and partition, stopping at the first user
' whose usr value and zone pass us_zn1_id; fuera_apert and pasada_apert then pick the event's
' label. Each outcome looks up the event id in deshabilita_est: with no row the event goes to
' array_temp_dat_id_m4 with status "O", and with a row it goes to hist_dat_id with the current
' local time, date and a dispatch note. varios_apertura runs after either, and a new thread then
' runs verifica_group_sms_mail_notify. When no user is credited, the same steps run with des in
' place of the user name. The connection dbs, the language setting idioma and the field
' thread_sms_whats are module state read or replaced here, and failures after unpacking are logged
' through errors_log, not rethrown.
Imports System.ServiceProcess
Partial Module Module2_4

    ''' <summary>
    ''' Expects at least sixteen elements. The reads below sit outside every Try, so a shorter array
    ''' throws IndexOutOfRangeException straight to the caller. The values stay typed as Object, so
    ''' the comparisons and concatenations that follow use late binding.
    ''' </summary>
    Private Sub apertura_CID(ByVal array_apertura_m4 As Object())
        Dim cta As Object = array_apertura_m4(0)
        Dim particion As Object = array_apertura_m4(1)
        Dim codigo As Object = array_apertura_m4(2)
        Dim zona_num As Object = array_apertura_m4(3)
        Dim codden As Object = array_apertura_m4(4)
        Dim prioridad As Object = array_apertura_m4(5)
        ' des replaces the user name in every fallback record and is appended to each errors_log
        ' context message.
        Dim des As Object = array_apertura_m4(6)
        Dim codigo_mg As Object = array_apertura_m4(7)
        Dim mg_forma As Object = array_apertura_m4(8)
        ' id is the key matched against deshabilita_est.numero, and it is copied into each queued
        ' entry.
        Dim id As Object = array_apertura_m4(9)
        ' dbcode appears only in queued entries, in parentheses after codigo; history records and
        ' notifications get codigo alone.
        Dim dbcode As Object = array_apertura_m4(10)
        Dim mg_tecnologia As Object = array_apertura_m4(11)
        Dim mg_tipo As Object = array_apertura_m4(12)
        Dim tipo_receptor As Object = array_apertura_m4(13)
        Dim tipo_evento As Object = array_apertura_m4(14)
        Dim grupo As Object = array_apertura_m4(15)

        Dim rec_user As New ADODB.Recordset
        Dim rec_desh_id As ADODB.Recordset
        ' Declared with upper bound 3, so the array has four slots. Only the first three are
        ' filled and passed on, and they are empty strings on every path here.
        Dim phone_number(3) As String
        phone_number(0) = ""
        phone_number(1) = ""
        phone_number(2) = ""
        ' The outer Try covers everything from here to the end. The inner Try blocks around the
        ' user scan and around each fallback branch log a failure and let the method carry on.
        Try

            ' Val returns 0 for "0", for an empty string or for text without a leading number, so
            ' in those cases a positive grupo becomes the zone. Example: zona_num "" and grupo 4
            ' give zona_num 4, which then feeds the zone test below and every "name - (4)" label.
            ' And does not short-circuit, so both sides are always evaluated.
            If Val(zona_num) = 0 And grupo > 0 Then
                zona_num = grupo
            End If

            ' Replaces the recordset created at the declaration. The rows found here are the
            ' candidate users, and the loop below stops at the first one that matches the zone, so
            ' at most one user is credited per event.
            rec_user = New ADODB.Recordset
            ' Single quotes are doubled so the values stay inside the SQL string literals, and
            ' appending "" turns a Nothing value into an empty string.
            rec_user.Open("select * from usuarios where cuenta_mst = '" & Replace(cta & "", "'", "''") & "' and num_part = '" & Replace(particion & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' Decides whether the fallback block after this Try runs; see the comment before the
            ' assignment at the end of the matching path.
            Dim usuario_encontrado As Boolean = False
            '****************************************** ANTES DE APERTURA
            Try
                ' Len gives 0 for Nothing, so a missing event type also enters. Example: "AB"
                ' (length 2) is checked against users, while "ABC" goes straight to the fallback
                ' with usuario_encontrado still False.
                If Len(tipo_evento) < 3 Then
                    ' The user scan runs only when verifica_evento returns True for this codigo
                    ' and codden. Otherwise the event is handled by the fallback.
                    If verifica_evento(codigo, codden) = True Then
                        ' An empty recordset means the body never runs, and the fallback handles
                        ' the event.
                        Do Until rec_user.EOF = True

                            ' Passes the row's usr value as text together with the possibly
                            ' substituted zona_num. Rows that fail this test are skipped by
                            ' MoveNext at the bottom of the loop.
                            If us_zn1_id(rec_user.Fields("usr").Value.ToString, zona_num) = True Then
                                ' Three cases, tested in this order. If fuera_apert returns True,
                                ' the after-hours label is used with a fixed priority of "2".
                                ' Otherwise, if pasada_apert returns True, the hours-last label is
                                ' used with the incoming prioridad. Otherwise codden itself is the
                                ' label, with prioridad. pasada_apert is called only when
                                ' fuera_apert returns False.
                                If fuera_apert(cta, particion) = True Then

                                    rec_desh_id = New ADODB.Recordset
                                    ' If no deshabilita_est row exists for this id, the event is
                                    ' sent to array_temp_dat_id_m4; if any row exists, it is sent
                                    ' to hist_dat_id instead. The same lookup is repeated in each
                                    ' of the six branches of this method.
                                    rec_desh_id.Open("select * from deshabilita_est where numero = '" & Replace(id & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                    If (rec_desh_id.EOF = True) Then

                                        If idioma = "English" Then
                                            ' Entry layout: account, codigo_mg, mg_forma, label,
                                            ' priority, code with dbcode, user name with zone,
                                            ' partition, id, status "O", technology, type,
                                            ' receiver type, an empty string and Nothing. Example:
                                            ' codigo "E130" and dbcode "7" give "E130 - (7)", and
                                            ' nombre "Guard" with zone 3 gives "Guard - (3)".
                                            array_temp_dat_id_m4(New String() {cta, codigo_mg, mg_forma, "OPENING AFTER HOURS", "2", codigo & " - (" & dbcode & ")", rec_user.Fields("nombre").Value.ToString & " - (" & zona_num & ")", particion, id, "O", mg_tecnologia, mg_tipo, tipo_receptor, "", Nothing})
                                        Else
                                            array_temp_dat_id_m4(New String() {cta, codigo_mg, mg_forma, "APERTURA FUERA DE HORARIO", "2", codigo & " - (" & dbcode & ")", rec_user.Fields("nombre").Value.ToString & " - (" & zona_num & ")", particion, id, "O", mg_tecnologia, mg_tipo, tipo_receptor, "", Nothing})
                                        End If
                                        usuario_encontrado = True
                                        ' The result is not used either way, and in the
                                        ' hist_dat_id branch below the same call is made without
                                        ' testing it at all.
                                        If varios_apertura(cta, particion, codigo_mg, mg_forma) = True Then
                                            'NO HACE NADA
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            ' The history record uses a different layout from the
                                            ' queued entry: partition comes second, the code lacks
                                            ' dbcode, and the record ends with local time as
                                            ' HH:mm:ss, the date as dd/MM/yyyy and a fixed
                                            ' dispatch note in the selected language. Converting
                                            ' Now to UTC and back gives local time again.
                                            hist_dat_id(New String() {cta, particion, codigo, "OPENING AFTER HOURS", "2", rec_user.Fields("nombre").Value.ToString & " - (" & zona_num & ")", codigo_mg, mg_forma, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", mg_tipo, tipo_receptor, Nothing})
                                        Else
                                            hist_dat_id(New String() {cta, particion, codigo, "APERTURA FUERA DE HORARIO", "2", rec_user.Fields("nombre").Value.ToString & " - (" & zona_num & ")", codigo_mg, mg_forma, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", mg_tipo, tipo_receptor, Nothing})
                                        End If

                                        usuario_encontrado = True
                                        varios_apertura(cta, particion, codigo_mg, mg_forma)
                                    End If
                                    ' Closed before the notification starts. An exception from
                                    ' here on leaves usuario_encontrado True, so the fallback does
                                    ' not process the event a second time.
                                    rec_desh_id.Close()

                                    If idioma = "English" Then
                                        'MODIFICACION : El envio del mensaje de sms y whatsapp
                                        'NOTIFICACION POR MENSAJES DE WHATSUP Y SMS
                                        'ENVIAR TEXTO TRADUCIDO EN ENGLISH
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        ' Thread payload: account, codigo_mg, mg_forma, label,
                                        ' priority, code without dbcode, user name with zone,
                                        ' partition, the zone again, two empty strings, the three
                                        ' empty phone numbers and Nothing. The thread is not
                                        ' joined, so this method may return while the notification
                                        ' is still running, and each start replaces the reference
                                        ' held in thread_sms_whats.
                                        thread_sms_whats.Start(New String() {cta, codigo_mg, mg_forma, "OPENING AFTER HOURS", "2", codigo, rec_user.Fields("nombre").Value.ToString & " - (" & zona_num & ")", particion, zona_num, "", "", phone_number(0), phone_number(1), phone_number(2), Nothing})
                                    Else
                                        'MODIFICACION : El envio del mensaje de sms y whatsapp
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {cta, codigo_mg, mg_forma, "APERTURA FUERA DE HORARIO", "2", codigo, rec_user.Fields("nombre").Value.ToString & " - (" & zona_num & ")", particion, zona_num, "", "", phone_number(0), phone_number(1), phone_number(2), Nothing})

                                    End If
                                ElseIf pasada_apert(cta, particion) = True Then
                                    rec_desh_id = New ADODB.Recordset
                                    ' Same lookup and the same queue-or-history split as in the
                                    ' after-hours branch.
                                    rec_desh_id.Open("select * from deshabilita_est where numero = '" & Replace(id & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                    If (rec_desh_id.EOF = True) Then

                                        If idioma = "English" Then
                                            ' Unlike the after-hours case, the queued entry and
                                            ' the history record here carry the incoming
                                            ' prioridad.
                                            array_temp_dat_id_m4(New String() {cta, codigo_mg, mg_forma, "OPENING HOURS LAST", prioridad, codigo & " - (" & dbcode & ")", rec_user.Fields("nombre").Value.ToString & " - (" & zona_num & ")", particion, id, "O", mg_tecnologia, mg_tipo, tipo_receptor, "", Nothing})
                                        Else
                                            array_temp_dat_id_m4(New String() {cta, codigo_mg, mg_forma, "APERTURA PASADA DE HORARIO", prioridad, codigo & " - (" & dbcode & ")", rec_user.Fields("nombre").Value.ToString & " - (" & zona_num & ")", particion, id, "O", mg_tecnologia, mg_tipo, tipo_receptor, "", Nothing})
                                        End If
                                        usuario_encontrado = True
                                        If varios_apertura(cta, particion, codigo_mg, mg_forma) = True Then
                                            'NO HACE NADA
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id(New String() {cta, particion, codigo, "OPENING HOURS LAST", prioridad, rec_user.Fields("nombre").Value.ToString & " - (" & zona_num & ")", codigo_mg, mg_forma, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", mg_tipo, tipo_receptor, Nothing})
                                        Else
                                            hist_dat_id(New String() {cta, particion, codigo, "APERTURA PASADA DE HORARIO", prioridad, rec_user.Fields("nombre").Value.ToString & " - (" & zona_num & ")", codigo_mg, mg_forma, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", mg_tipo, tipo_receptor, Nothing})
                                        End If
                                        usuario_encontrado = True
                                        varios_apertura(cta, particion, codigo_mg, mg_forma)
                                    End If
                                    rec_desh_id.Close()

                                    If idioma = "English" Then
                                        'MODIFICACION : El envio del mensaje de sms y whatsapp
                                        'NOTIFICACION POR MENSAJES DE WHATSUP Y SMS
                                        'ENVIAR TEXTO TRADUCIDO EN ENGLISH
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        ' In this branch the notification passes the fixed
                                        ' priority "2", while the queued entry above used
                                        ' prioridad. The fallback's hours-last branch passes
                                        ' prioridad instead.
                                        thread_sms_whats.Start(New String() {cta, codigo_mg, mg_forma, "OPENING HOURS LAST", "2", codigo, rec_user.Fields("nombre").Value.ToString & " - (" & zona_num & ")", particion, zona_num, "", "", phone_number(0), phone_number(1), phone_number(2), Nothing})
                                    Else
                                        'MODIFICACION : El envio del mensaje de sms y whatsapp
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {cta, codigo_mg, mg_forma, "APERTURA PASADA DE HORARIO", "2", codigo, rec_user.Fields("nombre").Value.ToString & " - (" & zona_num & ")", particion, zona_num, "", "", phone_number(0), phone_number(1), phone_number(2), Nothing})
                                    End If
                                Else
                                    ' Neither time check returned True, so the raw codden value is
                                    ' the label in both languages. Only the note in the
                                    ' hist_dat_id record depends on idioma here.
                                    rec_desh_id = New ADODB.Recordset
                                    rec_desh_id.Open("select * from deshabilita_est where numero = '" & Replace(id & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                    If (rec_desh_id.EOF = True) Then

                                        array_temp_dat_id_m4(New String() {cta, codigo_mg, mg_forma, codden, prioridad, codigo & " - (" & dbcode & ")", rec_user.Fields("nombre").Value.ToString & " - (" & zona_num & ")", particion, id, "O", mg_tecnologia, mg_tipo, tipo_receptor, "", Nothing})
                                        usuario_encontrado = True
                                        If varios_apertura(cta, particion, codigo_mg, mg_forma) = True Then
                                            'NO HACE NADA
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id(New String() {cta, particion, codigo, codden, prioridad, rec_user.Fields("nombre").Value.ToString & " - (" & zona_num & ")", codigo_mg, mg_forma, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", mg_tipo, tipo_receptor, Nothing})
                                        Else
                                            hist_dat_id(New String() {cta, particion, codigo, codden, prioridad, rec_user.Fields("nombre").Value.ToString & " - (" & zona_num & ")", codigo_mg, mg_forma, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", mg_tipo, tipo_receptor, Nothing})
                                        End If
                                        usuario_encontrado = True
                                        varios_apertura(cta, particion, codigo_mg, mg_forma)
                                    End If
                                    rec_desh_id.Close()

                                    'MODIFICACION : El envio del mensaje de sms y whatsapp
                                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    ' This notification is not switched by language either, and it
                                    ' carries prioridad.
                                    thread_sms_whats.Start(New String() {cta, codigo_mg, mg_forma, codden, prioridad, codigo, rec_user.Fields("nombre").Value.ToString & " - (" & zona_num & ")", particion, zona_num, "", "", phone_number(0), phone_number(1), phone_number(2), Nothing})
                                End If
                                ' The flag is set as soon as the event is queued or filed. If
                                ' anything throws before that, it stays False and the fallback
                                ' below handles the event, using des in place of the user name.
                                usuario_encontrado = True
                                ' Stops at the first matching user, leaving any later rows
                                ' unvisited.
                                Exit Do
                            End If
                            ' Advances only past users that failed us_zn1_id.
                            rec_user.MoveNext()
                        Loop
                    End If
                End If

            Catch ex As Exception
                ' Clears the Err object, closes the deshabilita_est recordset if it is still open
                ' and logs the failure. Execution then falls through to the usuario_encontrado
                ' test, so a failure here does not end the method.
                Err.Clear()
                ' rec_desh_id is still Nothing when the failure came before any lookup, and
                ' AndAlso keeps State from being read on Nothing. State 0 means closed.
                If Not rec_desh_id Is Nothing AndAlso rec_desh_id.State > 0 Then rec_desh_id.Close()
                ' The tag "aperturaCID 1" marks the matching phase, while 2 and 3 mark the
                ' fallback branches. The account is appended directly after the tag with no
                ' separator.
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - aperturaCID 1" & cta & " - " & codigo_mg & " num_part: " & particion & " codigo: " & codigo & " particion:" & mg_forma & " descrip: " & des)
            End Try

            ' Reached when no user matched the zone, when the event type had three or more
            ' characters, when verifica_evento returned False, or when the matching path threw
            ' before queueing or filing the event.
            ' des takes the place of the user name.
            If usuario_encontrado = False Then
                ' This call sits outside the inner Try blocks, so an exception from fuera_apert
                ' goes to the outer handler and the rest of the fallback is skipped.
                If fuera_apert(cta, particion) = True Then
                    Try
                        rec_desh_id = New ADODB.Recordset
                        rec_desh_id.Open("select * from deshabilita_est where numero = '" & Replace(id & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If (rec_desh_id.EOF = True) Then

                            If idioma = "English" Then
                                ' Same entry layout as in the matching path, with des and the zone
                                ' in place of the user name. A Nothing des concatenates as an
                                ' empty string, giving " - (3)" for zone 3.
                                array_temp_dat_id_m4(New String() {cta, codigo_mg, mg_forma, "OPENING AFTER HOURS", "2", codigo & " - (" & dbcode & ")", des & " - (" & zona_num & ")", particion, id, "O", mg_tecnologia, mg_tipo, tipo_receptor, "", Nothing})
                            Else
                                array_temp_dat_id_m4(New String() {cta, codigo_mg, mg_forma, "APERTURA FUERA DE HORARIO", "2", codigo & " - (" & dbcode & ")", des & " - (" & zona_num & ")", particion, id, "O", mg_tecnologia, mg_tipo, tipo_receptor, "", Nothing})
                            End If
                            If varios_apertura(cta, particion, codigo_mg, mg_forma) = True Then
                                'NO HACE NADA
                            End If
                        Else
                            If idioma = "English" Then
                                hist_dat_id(New String() {cta, particion, codigo, "OPENING AFTER HOURS", "2", des & " - (" & zona_num & ")", codigo_mg, mg_forma, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", mg_tipo, tipo_receptor, Nothing})
                            Else
                                hist_dat_id(New String() {cta, particion, codigo, "APERTURA FUERA DE HORARIO", "2", des & " - (" & zona_num & ")", codigo_mg, mg_forma, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", mg_tipo, tipo_receptor, Nothing})
                            End If
                            varios_apertura(cta, particion, codigo_mg, mg_forma)
                        End If
                        ' Closed before the notification starts, as in the matching path.
                        rec_desh_id.Close()

                        If idioma = "English" Then
                            'MODIFICACION : El envio del mensaje de sms y whatsapp
                            'NOTIFICACION POR MENSAJES DE WHATSUP Y SMS
                            'ENVIAR TEXTO TRADUCIDO EN ENGLISH
                            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(New String() {cta, codigo_mg, mg_forma, "OPENING AFTER HOURS", "2", codigo, des & " - (" & zona_num & ")", particion, zona_num, "", "", phone_number(0), phone_number(1), phone_number(2), Nothing})
                        Else
                            'MODIFICACION : El envio del mensaje de sms y whatsapp
                            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(New String() {cta, codigo_mg, mg_forma, "APERTURA FUERA DE HORARIO", "2", codigo, des & " - (" & zona_num & ")", particion, zona_num, "", "", phone_number(0), phone_number(1), phone_number(2), Nothing})
                        End If
                    Catch ex As Exception
                        ' Logs with the tag "aperturaCID 2". Nothing is retried, so the event goes
                        ' no further when this branch fails.
                        Err.Clear()
                        If Not rec_desh_id Is Nothing AndAlso rec_desh_id.State > 0 Then rec_desh_id.Close()
                        errors_log(ex.Message, "Servicio Eventos - Module2.4 - aperturaCID 2" & cta & " - " & codigo_mg & " num_part: " & particion & " codigo: " & codigo & " particion:" & mg_forma & " descrip: " & des)
                    End Try
                Else
                    Try
                        ' This call is inside the Try, unlike the fuera_apert call, so its
                        ' exceptions are logged with the tag "aperturaCID 3".
                        If pasada_apert(cta, particion) = True Then
                            rec_desh_id = New ADODB.Recordset
                            rec_desh_id.Open("select * from deshabilita_est where numero = '" & Replace(id & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                            If (rec_desh_id.EOF = True) Then
                                If idioma = "English" Then
                                    array_temp_dat_id_m4(New String() {cta, codigo_mg, mg_forma, "OPENING HOURS LAST", prioridad, codigo & " - (" & dbcode & ")", des & " - (" & zona_num & ")", particion, id, "O", mg_tecnologia, mg_tipo, tipo_receptor, "", Nothing})
                                Else
                                    array_temp_dat_id_m4(New String() {cta, codigo_mg, mg_forma, "APERTURA PASADA DE HORARIO", prioridad, codigo & " - (" & dbcode & ")", des & " - (" & zona_num & ")", particion, id, "O", mg_tecnologia, mg_tipo, tipo_receptor, "", Nothing})
                                End If

                                If varios_apertura(cta, particion, codigo_mg, mg_forma) = True Then
                                    'NO HACE NADA
                                End If
                            Else
                                If idioma = "English" Then
                                    hist_dat_id(New String() {cta, particion, codigo, "OPENING HOURS LAST", prioridad, des & " - (" & zona_num & ")", codigo_mg, mg_forma, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", mg_tipo, tipo_receptor, Nothing})
                                Else
                                    hist_dat_id(New String() {cta, particion, codigo, "APERTURA PASADA DE HORARIO", prioridad, des & " - (" & zona_num & ")", codigo_mg, mg_forma, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", mg_tipo, tipo_receptor, Nothing})
                                End If
                                varios_apertura(cta, particion, codigo_mg, mg_forma)
                            End If
                            rec_desh_id.Close()

                            If idioma = "English" Then
                                'MODIFICACION : El envio del mensaje de sms y whatsapp
                                'NOTIFICACION POR MENSAJES DE WHATSUP Y SMS
                                'ENVIAR TEXTO TRADUCIDO EN ENGLISH
                                thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                ' In this fallback branch the notification carries prioridad, the
                                ' same as the queued entry.
                                thread_sms_whats.Start(New String() {cta, codigo_mg, mg_forma, "OPENING HOURS LAST", prioridad, codigo, des & " - (" & zona_num & ")", particion, zona_num, "", "", phone_number(0), phone_number(1), phone_number(2), Nothing})
                            Else
                                'MODIFICACION : El envio del mensaje de sms y whatsapp
                                thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(New String() {cta, codigo_mg, mg_forma, "APERTURA PASADA DE HORARIO", prioridad, codigo, des & " - (" & zona_num & ")", particion, zona_num, "", "", phone_number(0), phone_number(1), phone_number(2), Nothing})
                            End If
                        Else
                            rec_desh_id = New ADODB.Recordset
                            rec_desh_id.Open("select * from deshabilita_est where numero = '" & Replace(id & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                            If (rec_desh_id.EOF = True) Then
                                ' codden is the label again, in either language, as in the
                                ' matching path's last branch.
                                array_temp_dat_id_m4(New String() {cta, codigo_mg, mg_forma, codden, prioridad, codigo & " - (" & dbcode & ")", des & " - (" & zona_num & ")", particion, id, "O", mg_tecnologia, mg_tipo, tipo_receptor, "", Nothing})
                                If varios_apertura(cta, particion, codigo_mg, mg_forma) = True Then
                                    'NO HACE NADA
                                End If
                            Else
                                If idioma = "English" Then
                                    hist_dat_id(New String() {cta, particion, codigo, codden, prioridad, des & " - (" & zona_num & ")", codigo_mg, mg_forma, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", mg_tipo, tipo_receptor, Nothing})
                                Else
                                    hist_dat_id(New String() {cta, particion, codigo, codden, prioridad, des & " - (" & zona_num & ")", codigo_mg, mg_forma, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", mg_tipo, tipo_receptor, Nothing})
                                End If
                                varios_apertura(cta, particion, codigo_mg, mg_forma)
                            End If
                            rec_desh_id.Close()

                            'MODIFICACION : El envio del mensaje de sms y whatsapp
                            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(New String() {cta, codigo_mg, mg_forma, codden, prioridad, codigo, des & " - (" & zona_num & ")", particion, zona_num, "", "", phone_number(0), phone_number(1), phone_number(2), Nothing})
                        End If
                    Catch ex As Exception
                        ' Same cleanup as the other handlers, after which the method goes on to
                        ' close rec_user.
                        Err.Clear()
                        If Not rec_desh_id Is Nothing AndAlso rec_desh_id.State > 0 Then rec_desh_id.Close()
                        errors_log(ex.Message, "Servicio Eventos - Module2.4 - aperturaCID 3" & cta & " - " & codigo_mg & " num_part: " & particion & " codigo: " & codigo & " particion:" & mg_forma & " descrip: " & des)
                    End Try
                End If
            End If
            ' Reached only when no exception escaped to the outer handler, which does its own
            ' close.
            rec_user.Close()
        Catch ex As Exception
            ' Catches failures outside the inner handlers, such as the usuarios query, fuera_apert
            ' in the fallback, or the rec_user.Close above.
            Err.Clear()
            If Not rec_user Is Nothing Then
                If rec_user.State > 0 Then
                    rec_user.Filter = ""
                    rec_user.Close()
                End If
                ' rec_user is local, so clearing it only drops this method's reference.
                rec_user = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - apertura_CID")
            ' Besides errors_log, the failure is written through eventlog_control, carrying only
            ' the event code.
            eventlog_control.WriteEntry("Module2.4 - apertura_CID " & codigo)
        End Try
    End Sub


End Module
