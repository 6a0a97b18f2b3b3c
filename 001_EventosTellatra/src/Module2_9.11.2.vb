Imports System.Threading

Partial Module Module2_9
    ''' <summary>
    ''' Expects an array of at least 16 values in a fixed slot order. Missing values are not
    ''' checked. The copies into locals happen before the outer Try, so a shorter array or a Nothing
    ''' array raises its exception to the caller instead of being logged here.
    ''' </summary>
    Private Sub apertura_CID(ByVal array_apertura_m9 As Object())
        ' All sixteen values are held as Object and converted implicitly when they are
        ' concatenated or placed into the String arrays below. Comparisons such as the group check
        ' are therefore late-bound.
        Dim cuenta_Apertura As Object
        Dim num_part_Apertura As Object
        Dim Codigo_Apertura As Object
        Dim Contacto_Id_Apertura As Object
        Dim Descrip_Evento_Apertura As Object
        Dim Descrip_Id_Apertura As Object
        Dim Descrip_Contacto_Apertura As Object
        Dim Fecha_Apertura As Object
        Dim Particion_Apertura As Object
        Dim Evento_Id_Apertura As Object
        Dim Descrip_Codigo_Apertura As Object
        Dim Tp_Serv_Alrm_Evento_Apertura As Object
        Dim Hora_Evento_Apertura As Object
        Dim Fecha_Evento_Apertura As Object
        Dim Procedimiento_Evento_Id_Apertura As Object
        Dim Grupo_Evento_Apertura As Object

        ' Slot order is 0 account, 1 partition number, 2 code, 3 contact id, 4 event description,
        ' 5 description id, 6 contact description, 7 date, 8 partition, 9 event id, 10 code
        ' description, 11 service type, 12 event hour, 13 event date, 14 procedure id and 15
        ' group. Every downstream array is built from these locals, so a caller that shifts a slot
        ' shifts every record written here.
        cuenta_Apertura = array_apertura_m9(0)
        num_part_Apertura = array_apertura_m9(1)
        Codigo_Apertura = array_apertura_m9(2)
        Contacto_Id_Apertura = array_apertura_m9(3)
        Descrip_Evento_Apertura = array_apertura_m9(4)
        Descrip_Id_Apertura = array_apertura_m9(5)
        Descrip_Contacto_Apertura = array_apertura_m9(6)
        Fecha_Apertura = array_apertura_m9(7)
        Particion_Apertura = array_apertura_m9(8)
        Evento_Id_Apertura = array_apertura_m9(9)
        Descrip_Codigo_Apertura = array_apertura_m9(10)
        Tp_Serv_Alrm_Evento_Apertura = array_apertura_m9(11)
        Hora_Evento_Apertura = array_apertura_m9(12)
        Fecha_Evento_Apertura = array_apertura_m9(13)
        Procedimiento_Evento_Id_Apertura = array_apertura_m9(14)
        Grupo_Evento_Apertura = array_apertura_m9(15)

        ' Created before the Try so that the outer handler always has an object to test. It is
        ' replaced by a fresh recordset inside the Try before it is opened.
        Dim rss_usuarios As ADODB.Recordset = New ADODB.Recordset
        ' Shared by every branch for the deshabilita_est lookup. It starts as Nothing, so each
        ' handler tests for Nothing and for an open state before closing it.
        Dim rss_hab As ADODB.Recordset
        ' Becomes True once the user path has queued the event or written it to history. Only the
        ' first handler reads it, to decide whether the contact path must still run after an
        ' error.
        Dim evento_registrado As Boolean = False
        ' Dim with upper bound 3 gives four slots, 0 to 3, and three of them are set to empty
        ' strings. Nothing in this sub changes them afterwards, so notification slots 11 to 13
        ' always carry empty strings from here.
        Dim whatsapp_nt(3) As String
        whatsapp_nt(0) = "" 'tipo whatsapp
        whatsapp_nt(1) = "" 'telefono
        whatsapp_nt(2) = "" 'mensaje

        Try

            ' A contact id whose Val is zero, such as "", "0" or text with no leading digits, is
            ' replaced by a positive group value. For example, contact "" with group 5 becomes
            ' contact 5, while contact "7" stays 7. Because And does not short-circuit, the group
            ' comparison is evaluated even when the contact is non-zero.
            If Val(Contacto_Id_Apertura) = 0 And (Grupo_Evento_Apertura > 0) Then
                Contacto_Id_Apertura = Grupo_Evento_Apertura
            End If

            rss_usuarios = New ADODB.Recordset
            ' Loads every user row for this account and partition. Each value is turned into a
            ' string with & "" and single quotes are doubled so that it stays inside the SQL
            ' literal; an account of A'1 is sent as 'A''1'. The recordset is read-only and is only
            ' moved forward in the loop below.
            rss_usuarios.Open("select * from usuarios where cuenta_mst = '" & Replace(cuenta_Apertura & "", "'", "''") & "' and num_part = '" & Replace(num_part_Apertura & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' Wraps the whole user path. A failure is logged as block 1, and control then either
            ' ends the event or falls into the contact path, depending on evento_registrado.
            Try
                ' Only a procedure id with fewer than three characters lets the user path run. For
                ' example, "" or "12" continues to verifica_evento, while "123" skips straight to
                ' the contact path below.
                If Len(Procedimiento_Evento_Id_Apertura) < 3 Then
                    ' verifica_evento is given the code and the event description. When it returns
                    ' False, no user is looked up and the contact path below handles the event
                    ' instead.
                    If verifica_evento(Codigo_Apertura, Descrip_Evento_Apertura) = True Then
                        ' Scans the partition's users in recordset order and stops at the first
                        ' one that us_zn1_id accepts for the contact id. With no match, the loop
                        ' ends at EOF and the contact path runs.
                        Do While rss_usuarios.EOF = False
                            ' The user's usr field is passed as a string together with the
                            ' possibly group-substituted contact id. The matched row's nombre
                            ' field is what appears as the name in every record of this path.
                            If us_zn1_id(rss_usuarios.Fields("usr").Value.ToString, Contacto_Id_Apertura) = True Then
                                ' The after-hours test runs before the past-hours test, so when
                                ' both would return True only the after-hours branch is taken.
                                ' Each branch below repeats the same three steps: the
                                ' deshabilita_est lookup, the storage of the record, then the
                                ' notification.
                                If fuera_apert(cuenta_Apertura, num_part_Apertura) = True Then
                                    rss_hab = New ADODB.Recordset
                                    ' Looks for the event id in deshabilita_est, using the same
                                    ' quote doubling as the user query. No row means the event is
                                    ' queued through temp_dat_id_m9. A row means it is written
                                    ' directly to history with an automatic-dispatch note instead.
                                    rss_hab.Open("select * from deshabilita_est where numero = '" & Replace(Evento_Id_Apertura & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                    If rss_hab.EOF = True Then
                                        ' Any idioma value other than exactly "English" selects
                                        ' the Spanish labels, including an empty value or a
                                        ' different capitalisation.
                                        If idioma = "English" Then
                                            ' The 15-slot record holds account, date, partition,
                                            ' label and priority "2", then "code - (code
                                            ' description)" and "name - (contact)". Those are
                                            ' followed by partition number, event id, the status
                                            ' letter "O", service type, event hour, event date, an
                                            ' empty string and Nothing. For code A1 with
                                            ' description Desc, user Guard and contact 3, slots 5
                                            ' and 6 read "A1 - (Desc)" and "Guard - (3)".
                                            temp_dat_id_m9(New String() {cuenta_Apertura, Fecha_Apertura, Particion_Apertura, "OPENING AFTER HOURS", "2", Codigo_Apertura & " - (" & Descrip_Codigo_Apertura & ")", rss_usuarios.Fields("nombre").Value.ToString & " - (" & Contacto_Id_Apertura & ")", num_part_Apertura, Evento_Id_Apertura, "O", Tp_Serv_Alrm_Evento_Apertura, Hora_Evento_Apertura, Fecha_Evento_Apertura, "", Nothing})
                                        Else
                                            temp_dat_id_m9(New String() {cuenta_Apertura, Fecha_Apertura, Particion_Apertura, "APERTURA FUERA DE HORARIO", "2", Codigo_Apertura & " - (" & Descrip_Codigo_Apertura & ")", rss_usuarios.Fields("nombre").Value.ToString & " - (" & Contacto_Id_Apertura & ")", num_part_Apertura, Evento_Id_Apertura, "O", Tp_Serv_Alrm_Evento_Apertura, Hora_Evento_Apertura, Fecha_Evento_Apertura, "", Nothing})
                                        End If
                                        ' Marks the user path as done, so that an error raised
                                        ' later in this branch, for example while starting the
                                        ' notification, does not send the event through the
                                        ' contact path a second time.
                                        evento_registrado = True
                                        ' varios_apertura is called for its effect on the same
                                        ' account, partition number, date and partition. Its
                                        ' Boolean result is evaluated but the If body is empty, so
                                        ' the outcome does not change the flow.
                                        If varios_apertura(cuenta_Apertura, num_part_Apertura, Fecha_Apertura, Particion_Apertura) = True Then
                                        End If
                                    Else
                                        ' Builds a history record instead of queueing the event.
                                        ' Its slot order differs from the queued record: partition
                                        ' number comes second and the code sits alone in slot 2,
                                        ' without its description.
                                        If idioma = "English" Then
                                            ' An upper bound of 13 gives 14 slots. Slots 0 to 12
                                            ' are filled and slot 13 is left as Nothing.
                                            Dim datos_hist(13) As String
                                            datos_hist(0) = cuenta_Apertura
                                            datos_hist(1) = num_part_Apertura
                                            datos_hist(2) = Codigo_Apertura
                                            datos_hist(3) = "OPENING AFTER HOURS"
                                            datos_hist(4) = "2"
                                            ' Uses the same "name - (contact)" text as the queued
                                            ' record, taken from the matched user's nombre field.
                                            datos_hist(5) = rss_usuarios.Fields("nombre").Value.ToString & " - (" & Contacto_Id_Apertura & ")"
                                            datos_hist(6) = Fecha_Apertura
                                            datos_hist(7) = Particion_Apertura
                                            ' Converting to UTC and back to local gives the
                                            ' current local time, which is formatted on a 24-hour
                                            ' clock. For example, nine seconds after 14:05 becomes
                                            ' "14:05:09". The next slot formats the same instant
                                            ' as day, month and four-digit year separated by
                                            ' slashes.
                                            datos_hist(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                            datos_hist(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                            ' This fixed note in slot 10 marks the record as
                                            ' closed automatically by the system rather than
                                            ' handled through a procedure. The Spanish branch
                                            ' stores the equivalent Spanish text.
                                            datos_hist(10) = "Automatic Dispatch System - No Procedure Selected Event"
                                            ' The original event hour and date from the input go
                                            ' into slots 11 and 12, after the processing time and
                                            ' date in slots 8 and 9.
                                            datos_hist(11) = Hora_Evento_Apertura
                                            datos_hist(12) = Fecha_Evento_Apertura
                                            ' Hands the 14-slot array to hist_dat_id. Nothing in
                                            ' this sub reads the array afterwards.
                                            hist_dat_id(datos_hist)
                                        Else
                                            Dim datos_hist(13) As String
                                            datos_hist(0) = cuenta_Apertura
                                            datos_hist(1) = num_part_Apertura
                                            datos_hist(2) = Codigo_Apertura
                                            datos_hist(3) = "APERTURA FUERA DE HORARIO"
                                            datos_hist(4) = "2"
                                            datos_hist(5) = rss_usuarios.Fields("nombre").Value.ToString & " - (" & Contacto_Id_Apertura & ")"
                                            datos_hist(6) = Fecha_Apertura
                                            datos_hist(7) = Particion_Apertura
                                            datos_hist(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                            datos_hist(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                            datos_hist(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado"
                                            datos_hist(11) = Hora_Evento_Apertura
                                            datos_hist(12) = Fecha_Evento_Apertura
                                            hist_dat_id(datos_hist)
                                        End If
                                        ' Set here as well, so the history branch counts as a
                                        ' handled event for the first handler just as the queued
                                        ' branch does.
                                        evento_registrado = True
                                        ' Called as a statement here, whereas the queued branch
                                        ' wraps the same call in an empty If. The effect is the
                                        ' same and the result is discarded either way.
                                        varios_apertura(cuenta_Apertura, num_part_Apertura, Fecha_Apertura, Particion_Apertura)
                                    End If
                                    ' Closed before the notification is prepared. If an error
                                    ' occurs after this point, the recordset's State is already
                                    ' zero and the handler skips a second Close.
                                    rss_hab.Close()

                                    ' The notification is sent whether the event was queued or
                                    ' written to history. Only the label text differs between the
                                    ' two language branches.
                                    If idioma = "English" Then
                                        ' An upper bound of 14 gives 15 slots. Slots 0 to 13 are
                                        ' filled and slot 14 stays Nothing.
                                        Dim datos_notifica(14) As String
                                        datos_notifica(0) = cuenta_Apertura
                                        datos_notifica(1) = Fecha_Apertura
                                        datos_notifica(2) = Particion_Apertura
                                        datos_notifica(3) = "OPENING AFTER HOURS"
                                        datos_notifica(4) = "2"
                                        datos_notifica(5) = Codigo_Apertura
                                        ' Slot 6 holds the formatted "name - (contact)" text,
                                        ' while slot 8 below holds the bare contact id, so the
                                        ' receiver gets both.
                                        datos_notifica(6) = rss_usuarios.Fields("nombre").Value.ToString & " - (" & Contacto_Id_Apertura & ")"
                                        datos_notifica(7) = num_part_Apertura
                                        datos_notifica(8) = Contacto_Id_Apertura
                                        ' Slots 9 and 10 are always empty strings in this sub.
                                        datos_notifica(9) = ""
                                        datos_notifica(10) = ""
                                        datos_notifica(11) = whatsapp_nt(0)
                                        datos_notifica(12) = whatsapp_nt(1)
                                        datos_notifica(13) = whatsapp_nt(2)
                                        ' A new thread is created for each notification and its
                                        ' reference overwrites the shared thread_sms_whats field.
                                        ' The sub does not join or wait for the thread, so
                                        ' delivery runs in parallel with the rest of the event
                                        ' processing.
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        ' The array is passed as the thread's start argument, so
                                        ' verifica_group_sms_mail_notify receives it as an Object
                                        ' and must read it in the same slot order.
                                        thread_sms_whats.Start(datos_notifica)
                                    Else
                                        Dim datos_notifica(14) As String
                                        datos_notifica(0) = cuenta_Apertura
                                        datos_notifica(1) = Fecha_Apertura
                                        datos_notifica(2) = Particion_Apertura
                                        datos_notifica(3) = "APERTURA FUERA DE HORARIO"
                                        datos_notifica(4) = "2"
                                        datos_notifica(5) = Codigo_Apertura
                                        datos_notifica(6) = rss_usuarios.Fields("nombre").Value.ToString & " - (" & Contacto_Id_Apertura & ")"
                                        datos_notifica(7) = num_part_Apertura
                                        datos_notifica(8) = Contacto_Id_Apertura
                                        datos_notifica(9) = ""
                                        datos_notifica(10) = ""
                                        datos_notifica(11) = whatsapp_nt(0)
                                        datos_notifica(12) = whatsapp_nt(1)
                                        datos_notifica(13) = whatsapp_nt(2)
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(datos_notifica)
                                    End If

                                ElseIf pasada_apert(cuenta_Apertura, num_part_Apertura) = True Then
                                    ' Reached when the event is not after hours and pasada_apert
                                    ' returns True. It follows the same three steps as the
                                    ' after-hours branch but uses the past-hours label.
                                    rss_hab = New ADODB.Recordset
                                    rss_hab.Open("select * from deshabilita_est where numero = '" & Replace(Evento_Id_Apertura & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                    If rss_hab.EOF = True Then
                                        If idioma = "English" Then
                                            ' Unlike the after-hours branch, slot 4 carries
                                            ' Descrip_Id_Apertura from the input instead of the
                                            ' fixed "2".
                                            temp_dat_id_m9(New String() {cuenta_Apertura, Fecha_Apertura, Particion_Apertura, "OPENING HOURS LAST", Descrip_Id_Apertura, Codigo_Apertura & " - (" & Descrip_Codigo_Apertura & ")", rss_usuarios.Fields("nombre").Value.ToString & " - (" & Contacto_Id_Apertura & ")", num_part_Apertura, Evento_Id_Apertura, "O", Tp_Serv_Alrm_Evento_Apertura, Hora_Evento_Apertura, Fecha_Evento_Apertura, "", Nothing})
                                        Else
                                            temp_dat_id_m9(New String() {cuenta_Apertura, Fecha_Apertura, Particion_Apertura, "APERTURA PASADA DE HORARIO", Descrip_Id_Apertura, Codigo_Apertura & " - (" & Descrip_Codigo_Apertura & ")", rss_usuarios.Fields("nombre").Value.ToString & " - (" & Contacto_Id_Apertura & ")", num_part_Apertura, Evento_Id_Apertura, "O", Tp_Serv_Alrm_Evento_Apertura, Hora_Evento_Apertura, Fecha_Evento_Apertura, "", Nothing})
                                        End If
                                        evento_registrado = True
                                        ' The Boolean result is evaluated but ignored, as in the
                                        ' after-hours branch.
                                        If varios_apertura(cuenta_Apertura, num_part_Apertura, Fecha_Apertura, Particion_Apertura) = True Then
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            Dim datos_hist(13) As String
                                            datos_hist(0) = cuenta_Apertura
                                            datos_hist(1) = num_part_Apertura
                                            datos_hist(2) = Codigo_Apertura
                                            datos_hist(3) = "OPENING HOURS LAST"
                                            ' Slot 4 carries the input's description id here as
                                            ' well, matching the queued record of this branch.
                                            datos_hist(4) = Descrip_Id_Apertura
                                            datos_hist(5) = rss_usuarios.Fields("nombre").Value.ToString & " - (" & Contacto_Id_Apertura & ")"
                                            datos_hist(6) = Fecha_Apertura
                                            datos_hist(7) = Particion_Apertura
                                            datos_hist(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                            datos_hist(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                            ' The English automatic-dispatch note is identical in
                                            ' all three branches; only the labels in slots 3 and 4
                                            ' differ.
                                            datos_hist(10) = "Automatic Dispatch System - No Procedure Selected Event"
                                            datos_hist(11) = Hora_Evento_Apertura
                                            datos_hist(12) = Fecha_Evento_Apertura
                                            hist_dat_id(datos_hist)
                                        Else
                                            Dim datos_hist(13) As String
                                            datos_hist(0) = cuenta_Apertura
                                            datos_hist(1) = num_part_Apertura
                                            datos_hist(2) = Codigo_Apertura
                                            datos_hist(3) = "APERTURA PASADA DE HORARIO"
                                            datos_hist(4) = Descrip_Id_Apertura
                                            datos_hist(5) = rss_usuarios.Fields("nombre").Value.ToString & " - (" & Contacto_Id_Apertura & ")"
                                            datos_hist(6) = Fecha_Apertura
                                            datos_hist(7) = Particion_Apertura
                                            datos_hist(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                            datos_hist(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                            datos_hist(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado"
                                            datos_hist(11) = Hora_Evento_Apertura
                                            datos_hist(12) = Fecha_Evento_Apertura
                                            hist_dat_id(datos_hist)
                                        End If
                                        evento_registrado = True
                                        ' Runs after the history write, so varios_apertura sees
                                        ' the event once it has been stored.
                                        varios_apertura(cuenta_Apertura, num_part_Apertura, Fecha_Apertura, Particion_Apertura)
                                    End If
                                    ' Closed before the notification, so a later error finds it
                                    ' already closed.
                                    rss_hab.Close()

                                    If idioma = "English" Then
                                        Dim datos_notifica(14) As String
                                        datos_notifica(0) = cuenta_Apertura
                                        datos_notifica(1) = Fecha_Apertura
                                        datos_notifica(2) = Particion_Apertura
                                        datos_notifica(3) = "OPENING HOURS LAST"
                                        ' In this user-path branch the notification carries "2" in
                                        ' slot 4, while the queued and history records above carry
                                        ' Descrip_Id_Apertura. The contact path's past-hours
                                        ' notification carries Descrip_Id_Apertura.
                                        datos_notifica(4) = "2"
                                        datos_notifica(5) = Codigo_Apertura
                                        datos_notifica(6) = rss_usuarios.Fields("nombre").Value.ToString & " - (" & Contacto_Id_Apertura & ")"
                                        datos_notifica(7) = num_part_Apertura
                                        datos_notifica(8) = Contacto_Id_Apertura
                                        datos_notifica(9) = ""
                                        datos_notifica(10) = ""
                                        datos_notifica(11) = whatsapp_nt(0)
                                        datos_notifica(12) = whatsapp_nt(1)
                                        datos_notifica(13) = whatsapp_nt(2)
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        ' As in every branch, the notification thread starts
                                        ' without being awaited.
                                        thread_sms_whats.Start(datos_notifica)
                                    Else
                                        Dim datos_notifica(14) As String
                                        datos_notifica(0) = cuenta_Apertura
                                        datos_notifica(1) = Fecha_Apertura
                                        datos_notifica(2) = Particion_Apertura
                                        datos_notifica(3) = "APERTURA PASADA DE HORARIO"
                                        datos_notifica(4) = "2"
                                        datos_notifica(5) = Codigo_Apertura
                                        datos_notifica(6) = rss_usuarios.Fields("nombre").Value.ToString & " - (" & Contacto_Id_Apertura & ")"
                                        datos_notifica(7) = num_part_Apertura
                                        datos_notifica(8) = Contacto_Id_Apertura
                                        datos_notifica(9) = ""
                                        datos_notifica(10) = ""
                                        datos_notifica(11) = whatsapp_nt(0)
                                        datos_notifica(12) = whatsapp_nt(1)
                                        datos_notifica(13) = whatsapp_nt(2)
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(datos_notifica)
                                    End If
                                Else
                                    ' Neither hours check applied, so the event keeps its own
                                    ' description and description id. No language split is needed
                                    ' here, because those labels come from the input.
                                    rss_hab = New ADODB.Recordset
                                    rss_hab.Open("select * from deshabilita_est where numero = '" & Replace(Evento_Id_Apertura & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                    If rss_hab.EOF = True Then
                                        ' The record has the same 15-slot layout as the hours
                                        ' branches, with the input's event description in slot 3
                                        ' and Descrip_Id_Apertura in slot 4.
                                        temp_dat_id_m9(New String() {cuenta_Apertura, Fecha_Apertura, Particion_Apertura, Descrip_Evento_Apertura, Descrip_Id_Apertura, Codigo_Apertura & " - (" & Descrip_Codigo_Apertura & ")", rss_usuarios.Fields("nombre").Value.ToString & " - (" & Contacto_Id_Apertura & ")", num_part_Apertura, Evento_Id_Apertura, "O", Tp_Serv_Alrm_Evento_Apertura, Hora_Evento_Apertura, Fecha_Evento_Apertura, "", Nothing})
                                        evento_registrado = True
                                        If varios_apertura(cuenta_Apertura, num_part_Apertura, Fecha_Apertura, Particion_Apertura) = True Then
                                        End If
                                    Else
                                        ' In this branch the language choice changes only the
                                        ' automatic-dispatch note in slot 10; every other slot is
                                        ' the same in both arms.
                                        If idioma = "English" Then
                                            Dim datos_hist(13) As String
                                            datos_hist(0) = cuenta_Apertura
                                            datos_hist(1) = num_part_Apertura
                                            datos_hist(2) = Codigo_Apertura
                                            datos_hist(3) = Descrip_Evento_Apertura
                                            datos_hist(4) = Descrip_Id_Apertura
                                            datos_hist(5) = rss_usuarios.Fields("nombre").Value.ToString & " - (" & Contacto_Id_Apertura & ")"
                                            datos_hist(6) = Fecha_Apertura
                                            datos_hist(7) = Particion_Apertura
                                            datos_hist(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                            datos_hist(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                            ' Same fixed note as the hours branches, so the
                                            ' history shows an automatic close regardless of which
                                            ' label was used.
                                            datos_hist(10) = "Automatic Dispatch System - No Procedure Selected Event"
                                            datos_hist(11) = Hora_Evento_Apertura
                                            datos_hist(12) = Fecha_Evento_Apertura
                                            hist_dat_id(datos_hist)
                                        Else
                                            Dim datos_hist(13) As String
                                            datos_hist(0) = cuenta_Apertura
                                            datos_hist(1) = num_part_Apertura
                                            datos_hist(2) = Codigo_Apertura
                                            datos_hist(3) = Descrip_Evento_Apertura
                                            datos_hist(4) = Descrip_Id_Apertura
                                            datos_hist(5) = rss_usuarios.Fields("nombre").Value.ToString & " - (" & Contacto_Id_Apertura & ")"
                                            datos_hist(6) = Fecha_Apertura
                                            datos_hist(7) = Particion_Apertura
                                            datos_hist(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                            datos_hist(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                            datos_hist(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado"
                                            datos_hist(11) = Hora_Evento_Apertura
                                            datos_hist(12) = Fecha_Evento_Apertura
                                            hist_dat_id(datos_hist)
                                        End If
                                        evento_registrado = True
                                        varios_apertura(cuenta_Apertura, num_part_Apertura, Fecha_Apertura, Particion_Apertura)
                                    End If
                                    ' Closed before the notification, as in the other branches.
                                    rss_hab.Close()

                                    ' A single notification is built without a language split,
                                    ' carrying the input's description and description id in slots
                                    ' 3 and 4.
                                    Dim datos_notifica(14) As String
                                    datos_notifica(0) = cuenta_Apertura
                                    datos_notifica(1) = Fecha_Apertura
                                    datos_notifica(2) = Particion_Apertura
                                    datos_notifica(3) = Descrip_Evento_Apertura
                                    datos_notifica(4) = Descrip_Id_Apertura
                                    datos_notifica(5) = Codigo_Apertura
                                    ' The name still comes from the matched user row, which
                                    ' remains the current row because the loop has not moved past
                                    ' it.
                                    datos_notifica(6) = rss_usuarios.Fields("nombre").Value.ToString & " - (" & Contacto_Id_Apertura & ")"
                                    datos_notifica(7) = num_part_Apertura
                                    datos_notifica(8) = Contacto_Id_Apertura
                                    datos_notifica(9) = ""
                                    datos_notifica(10) = ""
                                    datos_notifica(11) = whatsapp_nt(0)
                                    datos_notifica(12) = whatsapp_nt(1)
                                    datos_notifica(13) = whatsapp_nt(2)
                                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                    ' Started without waiting, after which the jump below ends the
                                    ' event.
                                    thread_sms_whats.Start(datos_notifica)
                                End If
                                ' Once a matching user has been handled in any of the three
                                ' branches, the scan stops and the contact path is skipped. Each
                                ' call therefore stores and notifies at most once through the user
                                ' path, even when several users would match.
                                GoTo cerrar_usuarios
                            End If
                            ' Moves to the next user only when the current one did not match the
                            ' contact id. At EOF the loop ends and execution continues after the
                            ' Try.
                            rss_usuarios.MoveNext()
                        Loop
                    End If
                End If
            Catch ex As Exception
                ' An exception in the user path is logged, and unless the user's event was already
                ' stored, control then continues into the section below, which runs the hours
                ' checks again with the contact description.
                ' The digit after "aperturaCID" in the message tells which of the three blocks
                ' failed.
                Err.Clear()
                ' An error can occur between opening rss_hab and closing it, so it is closed here
                ' only if it exists and is still open. State is zero for a recordset that was
                ' never opened or is already closed.
                If rss_hab IsNot Nothing AndAlso rss_hab.State > 0 Then rss_hab.Close()
                ' The block digit is followed directly by the account with no separator. Block 1
                ' with account 1234 therefore produces "aperturaCID 11234", followed by the date
                ' and the other identifying fields.
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - aperturaCID 1" & cuenta_Apertura & " - " & Fecha_Apertura & " num_part: " & num_part_Apertura & " codigo: " & Codigo_Apertura & " particion:" & Particion_Apertura & " descrip: " & Descrip_Contacto_Apertura)
                ' The jump still passes through the label, so the users recordset is closed
                ' whether or not the user path finished cleanly.
                If evento_registrado Then GoTo cerrar_usuarios
            End Try

            ' Reached when no user was reported: a procedure id of three or more characters,
            ' verifica_evento False, no matching user, or an error above before the user's event
            ' was stored. The order is the same as in the user path, after hours first and then past
            ' hours, but the shown name is Descrip_Contacto_Apertura.
            If fuera_apert(cuenta_Apertura, num_part_Apertura) = True Then
                ' Each contact-path branch has its own Try, so a failure is logged under its own
                ' block number while execution still reaches the label that closes the users
                ' recordset.
                Try
                    rss_hab = New ADODB.Recordset
                    ' Same lookup as in the user path. A row for the event id sends the record to
                    ' history instead of the queue.
                    rss_hab.Open("select * from deshabilita_est where numero = '" & Replace(Evento_Id_Apertura & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rss_hab.EOF = True Then
                        If idioma = "English" Then
                            ' Same 15-slot layout as the user path, but slot 6 is built from
                            ' Descrip_Contacto_Apertura and the contact id. For example, a contact
                            ' description "Front" with contact 3 gives "Front - (3)".
                            temp_dat_id_m9(New String() {cuenta_Apertura, Fecha_Apertura, Particion_Apertura, "OPENING AFTER HOURS", "2", Codigo_Apertura & " - (" & Descrip_Codigo_Apertura & ")", Descrip_Contacto_Apertura & " - (" & Contacto_Id_Apertura & ")", num_part_Apertura, Evento_Id_Apertura, "O", Tp_Serv_Alrm_Evento_Apertura, Hora_Evento_Apertura, Fecha_Evento_Apertura, "", Nothing})
                        Else
                            temp_dat_id_m9(New String() {cuenta_Apertura, Fecha_Apertura, Particion_Apertura, "APERTURA FUERA DE HORARIO", "2", Codigo_Apertura & " - (" & Descrip_Codigo_Apertura & ")", Descrip_Contacto_Apertura & " - (" & Contacto_Id_Apertura & ")", num_part_Apertura, Evento_Id_Apertura, "O", Tp_Serv_Alrm_Evento_Apertura, Hora_Evento_Apertura, Fecha_Evento_Apertura, "", Nothing})
                        End If
                        ' evento_registrado is not set in the contact path, because no code after
                        ' this point reads it.
                        If varios_apertura(cuenta_Apertura, num_part_Apertura, Fecha_Apertura, Particion_Apertura) = True Then
                        End If
                    Else
                        If idioma = "English" Then
                            Dim datos_hist(13) As String
                            datos_hist(0) = cuenta_Apertura
                            datos_hist(1) = num_part_Apertura
                            datos_hist(2) = Codigo_Apertura
                            datos_hist(3) = "OPENING AFTER HOURS"
                            datos_hist(4) = "2"
                            ' The history name also comes from the input's contact description
                            ' here, since no user row is available in this path.
                            datos_hist(5) = Descrip_Contacto_Apertura & " - (" & Contacto_Id_Apertura & ")"
                            datos_hist(6) = Fecha_Apertura
                            datos_hist(7) = Particion_Apertura
                            datos_hist(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                            datos_hist(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                            datos_hist(10) = "Automatic Dispatch System - No Procedure Selected Event"
                            datos_hist(11) = Hora_Evento_Apertura
                            datos_hist(12) = Fecha_Evento_Apertura
                            ' The 14-slot history array has the same layout as in the user path,
                            ' so hist_dat_id receives identical slot positions from both paths.
                            hist_dat_id(datos_hist)
                        Else
                            Dim datos_hist(13) As String
                            datos_hist(0) = cuenta_Apertura
                            datos_hist(1) = num_part_Apertura
                            datos_hist(2) = Codigo_Apertura
                            datos_hist(3) = "APERTURA FUERA DE HORARIO"
                            datos_hist(4) = "2"
                            datos_hist(5) = Descrip_Contacto_Apertura & " - (" & Contacto_Id_Apertura & ")"
                            datos_hist(6) = Fecha_Apertura
                            datos_hist(7) = Particion_Apertura
                            datos_hist(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                            datos_hist(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                            datos_hist(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado"
                            datos_hist(11) = Hora_Evento_Apertura
                            datos_hist(12) = Fecha_Evento_Apertura
                            hist_dat_id(datos_hist)
                        End If
                        ' Called after the history write, matching the order used in the queued
                        ' branch and in the user path.
                        varios_apertura(cuenta_Apertura, num_part_Apertura, Fecha_Apertura, Particion_Apertura)
                    End If
                    ' Closed before the notification. A later failure finds State zero and skips
                    ' the second Close in the handler.
                    rss_hab.Close()

                    If idioma = "English" Then
                        Dim datos_notifica(14) As String
                        datos_notifica(0) = cuenta_Apertura
                        datos_notifica(1) = Fecha_Apertura
                        datos_notifica(2) = Particion_Apertura
                        datos_notifica(3) = "OPENING AFTER HOURS"
                        datos_notifica(4) = "2"
                        datos_notifica(5) = Codigo_Apertura
                        ' The notification shows the contact description, while slot 8 still holds
                        ' the bare contact id.
                        datos_notifica(6) = Descrip_Contacto_Apertura & " - (" & Contacto_Id_Apertura & ")"
                        datos_notifica(7) = num_part_Apertura
                        datos_notifica(8) = Contacto_Id_Apertura
                        datos_notifica(9) = ""
                        datos_notifica(10) = ""
                        datos_notifica(11) = whatsapp_nt(0)
                        datos_notifica(12) = whatsapp_nt(1)
                        datos_notifica(13) = whatsapp_nt(2)
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        ' Started without waiting for the thread, as in the user path.
                        thread_sms_whats.Start(datos_notifica)
                    Else
                        Dim datos_notifica(14) As String
                        datos_notifica(0) = cuenta_Apertura
                        datos_notifica(1) = Fecha_Apertura
                        datos_notifica(2) = Particion_Apertura
                        datos_notifica(3) = "APERTURA FUERA DE HORARIO"
                        datos_notifica(4) = "2"
                        datos_notifica(5) = Codigo_Apertura
                        datos_notifica(6) = Descrip_Contacto_Apertura & " - (" & Contacto_Id_Apertura & ")"
                        datos_notifica(7) = num_part_Apertura
                        datos_notifica(8) = Contacto_Id_Apertura
                        datos_notifica(9) = ""
                        datos_notifica(10) = ""
                        datos_notifica(11) = whatsapp_nt(0)
                        datos_notifica(12) = whatsapp_nt(1)
                        datos_notifica(13) = whatsapp_nt(2)
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(datos_notifica)
                    End If
                Catch ex As Exception
                    ' Err.Clear resets the legacy Err object, which is separate from the caught
                    ' exception that is logged below.
                    Err.Clear()
                    If rss_hab IsNot Nothing AndAlso rss_hab.State > 0 Then rss_hab.Close()
                    ' Logged as block 2. Execution then continues at the label, so the users
                    ' recordset is still closed.
                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - aperturaCID 2" & cuenta_Apertura & " - " & Fecha_Apertura & " num_part: " & num_part_Apertura & " codigo: " & Codigo_Apertura & " particion:" & Particion_Apertura & " descrip: " & Descrip_Contacto_Apertura)
                End Try
            Else
                ' The Try starts before pasada_apert, so an exception from the hours check itself
                ' is also logged as block 3.
                Try
                    ' Only reached when fuera_apert returned False, which gives the same
                    ' after-hours-first priority as the user path.
                    If pasada_apert(cuenta_Apertura, num_part_Apertura) = True Then
                        rss_hab = New ADODB.Recordset
                        rss_hab.Open("select * from deshabilita_est where numero = '" & Replace(Evento_Id_Apertura & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rss_hab.EOF = True Then
                            If idioma = "English" Then
                                ' Slot 4 carries Descrip_Id_Apertura here, as in the user path's
                                ' past-hours record.
                                temp_dat_id_m9(New String() {cuenta_Apertura, Fecha_Apertura, Particion_Apertura, "OPENING HOURS LAST", Descrip_Id_Apertura, Codigo_Apertura & " - (" & Descrip_Codigo_Apertura & ")", Descrip_Contacto_Apertura & " - (" & Contacto_Id_Apertura & ")", num_part_Apertura, Evento_Id_Apertura, "O", Tp_Serv_Alrm_Evento_Apertura, Hora_Evento_Apertura, Fecha_Evento_Apertura, "", Nothing})
                            Else
                                temp_dat_id_m9(New String() {cuenta_Apertura, Fecha_Apertura, Particion_Apertura, "APERTURA PASADA DE HORARIO", Descrip_Id_Apertura, Codigo_Apertura & " - (" & Descrip_Codigo_Apertura & ")", Descrip_Contacto_Apertura & " - (" & Contacto_Id_Apertura & ")", num_part_Apertura, Evento_Id_Apertura, "O", Tp_Serv_Alrm_Evento_Apertura, Hora_Evento_Apertura, Fecha_Evento_Apertura, "", Nothing})
                            End If
                            If varios_apertura(cuenta_Apertura, num_part_Apertura, Fecha_Apertura, Particion_Apertura) = True Then
                            End If
                        Else
                            If idioma = "English" Then
                                Dim datos_hist(13) As String
                                datos_hist(0) = cuenta_Apertura
                                datos_hist(1) = num_part_Apertura
                                datos_hist(2) = Codigo_Apertura
                                datos_hist(3) = "OPENING HOURS LAST"
                                datos_hist(4) = Descrip_Id_Apertura
                                datos_hist(5) = Descrip_Contacto_Apertura & " - (" & Contacto_Id_Apertura & ")"
                                datos_hist(6) = Fecha_Apertura
                                datos_hist(7) = Particion_Apertura
                                datos_hist(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                datos_hist(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                datos_hist(10) = "Automatic Dispatch System - No Procedure Selected Event"
                                datos_hist(11) = Hora_Evento_Apertura
                                datos_hist(12) = Fecha_Evento_Apertura
                                hist_dat_id(datos_hist)
                            Else
                                Dim datos_hist(13) As String
                                datos_hist(0) = cuenta_Apertura
                                datos_hist(1) = num_part_Apertura
                                datos_hist(2) = Codigo_Apertura
                                datos_hist(3) = "APERTURA PASADA DE HORARIO"
                                datos_hist(4) = Descrip_Id_Apertura
                                datos_hist(5) = Descrip_Contacto_Apertura & " - (" & Contacto_Id_Apertura & ")"
                                datos_hist(6) = Fecha_Apertura
                                datos_hist(7) = Particion_Apertura
                                datos_hist(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                datos_hist(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                datos_hist(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado"
                                datos_hist(11) = Hora_Evento_Apertura
                                datos_hist(12) = Fecha_Evento_Apertura
                                hist_dat_id(datos_hist)
                            End If
                            ' Called after the history write, in the same order as the other
                            ' branches.
                            varios_apertura(cuenta_Apertura, num_part_Apertura, Fecha_Apertura, Particion_Apertura)
                        End If
                        rss_hab.Close()

                        If idioma = "English" Then
                            Dim datos_notifica(14) As String
                            datos_notifica(0) = cuenta_Apertura
                            datos_notifica(1) = Fecha_Apertura
                            datos_notifica(2) = Particion_Apertura
                            datos_notifica(3) = "OPENING HOURS LAST"
                            ' In the contact path, the past-hours notification carries the input's
                            ' description id in slot 4.
                            datos_notifica(4) = Descrip_Id_Apertura
                            datos_notifica(5) = Codigo_Apertura
                            datos_notifica(6) = Descrip_Contacto_Apertura & " - (" & Contacto_Id_Apertura & ")"
                            datos_notifica(7) = num_part_Apertura
                            datos_notifica(8) = Contacto_Id_Apertura
                            datos_notifica(9) = ""
                            datos_notifica(10) = ""
                            datos_notifica(11) = whatsapp_nt(0)
                            datos_notifica(12) = whatsapp_nt(1)
                            datos_notifica(13) = whatsapp_nt(2)
                            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                            ' Started without waiting, after which control leaves the Try and
                            ' reaches the label.
                            thread_sms_whats.Start(datos_notifica)
                        Else
                            Dim datos_notifica(14) As String
                            datos_notifica(0) = cuenta_Apertura
                            datos_notifica(1) = Fecha_Apertura
                            datos_notifica(2) = Particion_Apertura
                            datos_notifica(3) = "APERTURA PASADA DE HORARIO"
                            datos_notifica(4) = Descrip_Id_Apertura
                            datos_notifica(5) = Codigo_Apertura
                            datos_notifica(6) = Descrip_Contacto_Apertura & " - (" & Contacto_Id_Apertura & ")"
                            datos_notifica(7) = num_part_Apertura
                            datos_notifica(8) = Contacto_Id_Apertura
                            datos_notifica(9) = ""
                            datos_notifica(10) = ""
                            datos_notifica(11) = whatsapp_nt(0)
                            datos_notifica(12) = whatsapp_nt(1)
                            datos_notifica(13) = whatsapp_nt(2)
                            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(datos_notifica)
                        End If

                    Else
                        ' Neither hours check applied. The event is stored with the input's own
                        ' description, and the name comes from the contact description.
                        rss_hab = New ADODB.Recordset
                        rss_hab.Open("select * from deshabilita_est where numero = '" & Replace(Evento_Id_Apertura & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rss_hab.EOF = True Then
                            ' Slot 3 carries the input's event description and slot 4 its
                            ' description id, so no language split is needed for the queued
                            ' record.
                            temp_dat_id_m9(New String() {cuenta_Apertura, Fecha_Apertura, Particion_Apertura, Descrip_Evento_Apertura, Descrip_Id_Apertura, Codigo_Apertura & " - (" & Descrip_Codigo_Apertura & ")", Descrip_Contacto_Apertura & " - (" & Contacto_Id_Apertura & ")", num_part_Apertura, Evento_Id_Apertura, "O", Tp_Serv_Alrm_Evento_Apertura, Hora_Evento_Apertura, Fecha_Evento_Apertura, "", Nothing})
                            ' The Boolean result is evaluated but ignored, as in every queued
                            ' branch.
                            If varios_apertura(cuenta_Apertura, num_part_Apertura, Fecha_Apertura, Particion_Apertura) = True Then
                            End If
                        Else
                            If idioma = "English" Then
                                Dim datos_hist(13) As String
                                datos_hist(0) = cuenta_Apertura
                                datos_hist(1) = num_part_Apertura
                                datos_hist(2) = Codigo_Apertura
                                datos_hist(3) = Descrip_Evento_Apertura
                                datos_hist(4) = Descrip_Id_Apertura
                                datos_hist(5) = Descrip_Contacto_Apertura & " - (" & Contacto_Id_Apertura & ")"
                                datos_hist(6) = Fecha_Apertura
                                datos_hist(7) = Particion_Apertura
                                datos_hist(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                datos_hist(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                datos_hist(10) = "Automatic Dispatch System - No Procedure Selected Event"
                                datos_hist(11) = Hora_Evento_Apertura
                                datos_hist(12) = Fecha_Evento_Apertura
                                ' As in the other history branches, the English and Spanish arms
                                ' differ only in the slot 10 note.
                                hist_dat_id(datos_hist)
                            Else
                                Dim datos_hist(13) As String
                                datos_hist(0) = cuenta_Apertura
                                datos_hist(1) = num_part_Apertura
                                datos_hist(2) = Codigo_Apertura
                                datos_hist(3) = Descrip_Evento_Apertura
                                datos_hist(4) = Descrip_Id_Apertura
                                datos_hist(5) = Descrip_Contacto_Apertura & " - (" & Contacto_Id_Apertura & ")"
                                datos_hist(6) = Fecha_Apertura
                                datos_hist(7) = Particion_Apertura
                                datos_hist(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                datos_hist(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                datos_hist(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado"
                                datos_hist(11) = Hora_Evento_Apertura
                                datos_hist(12) = Fecha_Evento_Apertura
                                hist_dat_id(datos_hist)
                            End If
                            varios_apertura(cuenta_Apertura, num_part_Apertura, Fecha_Apertura, Particion_Apertura)
                        End If
                        ' Closed before the notification, as in the other branches.
                        rss_hab.Close()

                        ' A single notification with no language split, carrying the input's
                        ' description and description id.
                        Dim datos_notifica(14) As String
                        datos_notifica(0) = cuenta_Apertura
                        datos_notifica(1) = Fecha_Apertura
                        datos_notifica(2) = Particion_Apertura
                        datos_notifica(3) = Descrip_Evento_Apertura
                        datos_notifica(4) = Descrip_Id_Apertura
                        datos_notifica(5) = Codigo_Apertura
                        datos_notifica(6) = Descrip_Contacto_Apertura & " - (" & Contacto_Id_Apertura & ")"
                        datos_notifica(7) = num_part_Apertura
                        datos_notifica(8) = Contacto_Id_Apertura
                        datos_notifica(9) = ""
                        datos_notifica(10) = ""
                        datos_notifica(11) = whatsapp_nt(0)
                        datos_notifica(12) = whatsapp_nt(1)
                        datos_notifica(13) = whatsapp_nt(2)
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        ' Started without waiting for the thread, after which control reaches the
                        ' label.
                        thread_sms_whats.Start(datos_notifica)

                    End If
                Catch ex As Exception
                    Err.Clear()
                    If rss_hab IsNot Nothing AndAlso rss_hab.State > 0 Then rss_hab.Close()
                    ' Logged as block 3, covering both the pasada_apert call and the default
                    ' branch.
                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - aperturaCID 3" & cuenta_Apertura & " - " & Fecha_Apertura & " num_part: " & num_part_Apertura & " codigo: " & Codigo_Apertura & " particion:" & Particion_Apertura & " descrip: " & Descrip_Contacto_Apertura)
                End Try
            End If

' Reached on normal completion of either path, from the jump after a handled user, and from the
' first handler when the user's event was already stored.
cerrar_usuarios:
            ' Closes the users recordset on every path that reaches the label. If Close itself
            ' fails, the outer handler runs and retries the close only when the recordset is still
            ' open.
            rss_usuarios.Close()

        Catch ex As Exception
            ' Handles errors outside the per-block handlers, such as failing to open the users
            ' query, the group comparison above, or the final Close.
            Err.Clear()
            If rss_usuarios IsNot Nothing Then
                ' A closed ADODB recordset raises an error on Close, so Close is attempted only
                ' when State reports the recordset as open.
                If rss_usuarios.State > 0 Then
                    rss_usuarios.Filter = ""
                    rss_usuarios.Close()
                End If
                ' Releasing the reference leaves nothing for a later step to reuse, because the
                ' sub ends after logging.
                rss_usuarios = Nothing
            End If
            ' Logs only the exception message and the sub name; none of the event's identifying
            ' fields are included here.
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - apertura_CID")
            ' The event-log entry records only the event code, as a short marker alongside the
            ' more detailed errors_log entry.
            eventlog_control.WriteEntry("Module2.9 - apertura_CID " & Codigo_Apertura)
        End Try

    End Sub

End Module
