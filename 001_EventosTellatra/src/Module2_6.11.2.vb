' Handles one opening event from an alarm account. The work is split into a per-user pass and a
' fallback pass. The per-user pass looks up the users of the account and partition and acts for
' the first user that us_zn1_id accepts. The fallback pass runs when no user branch set
' encontrado, and it labels the event with the incoming evento text instead of a user name. Each
' path checks fuera_apert first, then pasada_apert, and otherwise uses the default. A
' deshabilita_est lookup then decides whether the event is queued through temp_dat_id_m6 or filed
' straight to history through hist_dat_id. Every path then starts a notification thread.
Imports ADODB
Imports System.ServiceProcess
Imports System.Threading


Partial Module Module2_6
    ''' <summary>
    ''' Takes a single Object array instead of separate parameters, so it can be started as a thread
    ''' procedure or queued as one work item. The slot positions below are fixed and must match
    ''' whatever code builds the array.
    ''' </summary>
    Private Sub apertura_CID(array_apertura_m6 As Object())
        ' These reads sit before the Try, so an array with fewer than 16 slots throws
        ' IndexOutOfRangeException to the caller instead of being logged here.
        Dim cuenta_mst As Object = array_apertura_m6(0)
        Dim num_part As Object = array_apertura_m6(1)
        Dim codigo As Object = array_apertura_m6(2)
        Dim particion As Object = array_apertura_m6(3)
        Dim zona As Object = array_apertura_m6(4)
        Dim descrip As Object = array_apertura_m6(5)
        Dim evento As Object = array_apertura_m6(6)
        Dim ademco_id As Object = array_apertura_m6(7)
        Dim fecha_sistema As Object = array_apertura_m6(8)
        Dim hora_sistema As Object = array_apertura_m6(9)
        Dim grupo As Object = array_apertura_m6(10)
        Dim forma As Object = array_apertura_m6(11)
        Dim tecnologia_ As Object = array_apertura_m6(12)
        Dim id_server As Object = array_apertura_m6(13)
        Dim grupo_eve As Object = array_apertura_m6(14)
        Dim adw_id As Object = array_apertura_m6(15)
        Dim rsapert As Recordset = New Recordset
        ' Not created until a branch needs it. The handlers test it for Nothing before closing it,
        ' because an exception may occur before any lookup has been opened.
        Dim rsdeshabilita As Recordset
        ' Holds four slots, indexes 0 to 3. Only slots 0 to 2 are set to empty strings, and those
        ' three fill positions 11 to 13 of every notification array. Slot 3 stays Nothing and is
        ' never sent.
        Dim param_array(3) As String : param_array(0) = "" : param_array(1) = "" : param_array(2) = ""
        ' Set as soon as a user branch has queued or filed the event. While False, the fallback
        ' block below handles the event.
        Dim encontrado As Boolean = False

        Try
            ' Uses adw_id as the partition when the panel reported none. For example, particion
            ' "0" and adw_id 5 make particion 5. That value then goes to us_zn1_id and appears in
            ' every " - (5)" label suffix. VB's And evaluates both comparisons, so adw_id is
            ' compared even when particion is non-zero.
            If Val(particion) = 0 And adw_id > 0 Then particion = adw_id

            rsapert = New Recordset
            ' Single quotes are doubled so that the values stay inside the SQL string literals.
            ' For example, 12'3 becomes 12''3. The recordset stays open across both passes and is
            ' closed only at the end of the method or in the outer handler.
            rsapert.Open("select * from usuarios where cuenta_mst = '" & Replace(CStr(cuenta_mst), "'", "''") & "' and num_part = '" & Replace(CStr(num_part), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            Try
                ' Only a grupo_eve shorter than three characters enters the per-user pass. Any
                ' longer value goes straight to the fallback with encontrado still False.
                If Len(grupo_eve) < 3 Then
                    ' When verifica_evento rejects the code and zone, the loop never runs and the
                    ' fallback handles the event.
                    If verifica_evento(codigo, zona) Then
                        ' An account with no matching user rows leaves EOF True at once.
                        ' encontrado then stays False, and the fallback uses evento in place of a
                        ' user name.
                        Do While Not rsapert.EOF
                            ' The first row whose usr passes us_zn1_id for this partition handles
                            ' the event. Rows that fail are skipped by MoveNext at the end of the
                            ' loop.
                            If us_zn1_id(rsapert.Fields("usr").Value.ToString, particion) Then
                                ' The after-hours test comes first. pasada_apert is consulted only
                                ' when fuera_apert returns False, and the default branch runs when
                                ' both are False, so exactly one of the three branches runs for
                                ' the matching user. Neither test depends on the user row.
                                If fuera_apert(cuenta_mst, num_part) Then
                                    rsdeshabilita = New Recordset
                                    ' The table is keyed by hora_sistema. A row found here does
                                    ' not stop the event: it only switches it from the pending
                                    ' queue to the history table.
                                    rsdeshabilita.Open("select * from deshabilita_est where numero = '" & Replace(CStr(hora_sistema), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                    ' No deshabilita_est row means the event is queued as a
                                    ' pending row. Queue slot 3 holds the event text, slot 4 the
                                    ' priority, and slot 5 codigo with grupo, for example E401 and
                                    ' G1 giving "E401 - (G1)". Slot 6 holds the user name with the
                                    ' partition, and slot 9 is the fixed type "O".
                                    If rsdeshabilita.EOF Then
                                        If idioma = "English" Then
                                            temp_dat_id_m6({cuenta_mst, ademco_id, fecha_sistema, "OPENING AFTER HOURS", "2", codigo & " - (" & grupo & ")", rsapert.Fields("nombre").Value.ToString & " - (" & particion & ")", num_part, hora_sistema, "O", forma, tecnologia_, id_server, "", Nothing})
                                        Else
                                            temp_dat_id_m6({cuenta_mst, ademco_id, fecha_sistema, "APERTURA FUERA DE HORARIO", "2", codigo & " - (" & grupo & ")", rsapert.Fields("nombre").Value.ToString & " - (" & particion & ")", num_part, hora_sistema, "O", forma, tecnologia_, id_server, "", Nothing})
                                        End If
                                        encontrado = True
                                        ' varios_apertura is called in every branch after the
                                        ' event is queued or filed, with the same four arguments
                                        ' in each case.
                                        If varios_apertura(cuenta_mst, num_part, ademco_id, fecha_sistema) Then

                                        End If
                                    Else
                                        ' With a deshabilita_est row present, the event skips the
                                        ' queue. It is written to history with the current local
                                        ' time as HH:mm:ss and the date as dd/MM/yyyy, plus a
                                        ' fixed automatic-dispatch note in the configured
                                        ' language.
                                        If idioma = "English" Then
                                            hist_dat_id({cuenta_mst, num_part, codigo, "OPENING AFTER HOURS", "2", rsapert.Fields("nombre").Value.ToString & " - (" & particion & ")", ademco_id, fecha_sistema, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", tecnologia_, id_server, Nothing})
                                        Else
                                            hist_dat_id({cuenta_mst, num_part, codigo, "APERTURA FUERA DE HORARIO", "2", rsapert.Fields("nombre").Value.ToString & " - (" & particion & ")", ademco_id, fecha_sistema, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", tecnologia_, id_server, Nothing})
                                        End If
                                        encontrado = True
                                        varios_apertura(cuenta_mst, num_part, ademco_id, fecha_sistema)
                                    End If
                                    ' Closed before the notification starts. If an exception is
                                    ' raised between Open and this line, the handler below closes
                                    ' it.
                                    rsdeshabilita.Close()

                                    ' The notification is sent whether the event was queued or
                                    ' filed to history. The deshabilita_est row only changes where
                                    ' the event is recorded.
                                    If idioma = "English" Then
                                        ' The notification array carries codigo without the group
                                        ' suffix. Positions 7 and 8 hold num_part and particion,
                                        ' positions 9 and 10 are empty strings, and the array ends
                                        ' with Nothing. The Object values are converted to String
                                        ' when the array is built.
                                        Dim msg_to_send() As String = {cuenta_mst, ademco_id, fecha_sistema, "OPENING AFTER HOURS", "2", codigo, rsapert.Fields("nombre").Value.ToString & " - (" & particion & ")", num_part, particion, "", "", param_array(0), param_array(1), param_array(2), Nothing}
                                        ' thread_sms_whats is a shared field that each call
                                        ' overwrites. The started thread runs on its own, and this
                                        ' method does not wait for it. The notification can
                                        ' therefore still be running after apertura_CID returns.
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(msg_to_send)
                                    Else
                                        Dim msg_to_send() As String = {cuenta_mst, ademco_id, fecha_sistema, "APERTURA FUERA DE HORARIO", "2", codigo, rsapert.Fields("nombre").Value.ToString & " - (" & particion & ")", num_part, particion, "", "", param_array(0), param_array(1), param_array(2), Nothing}
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(msg_to_send)
                                    End If

                                ElseIf pasada_apert(cuenta_mst, num_part) Then '--------------------------- APERTURA PASADA DE HORARIO ---------------------------
                                    rsdeshabilita = New Recordset
                                    ' Same lookup as in the after-hours branch. Only the event
                                    ' text and the use of descrip as queue priority differ.
                                    rsdeshabilita.Open("select * from deshabilita_est where numero = '" & Replace(CStr(hora_sistema), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                    If rsdeshabilita.EOF Then
                                        If idioma = "English" Then
                                            ' The queue row carries descrip in the priority slot
                                            ' in both languages.
                                            temp_dat_id_m6({cuenta_mst, ademco_id, fecha_sistema, "OPENING HOURS LAST", descrip, codigo & " - (" & grupo & ")", rsapert.Fields("nombre").Value.ToString & " - (" & particion & ")", num_part, hora_sistema, "O", forma, tecnologia_, id_server, "", Nothing})
                                        Else
                                            temp_dat_id_m6({cuenta_mst, ademco_id, fecha_sistema, "APERTURA PASADA DE HORARIO", descrip, codigo & " - (" & grupo & ")", rsapert.Fields("nombre").Value.ToString & " - (" & particion & ")", num_part, hora_sistema, "O", forma, tecnologia_, id_server, "", Nothing})
                                        End If
                                        encontrado = True
                                        If varios_apertura(cuenta_mst, num_part, ademco_id, fecha_sistema) Then

                                        End If
                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id({cuenta_mst, num_part, codigo, "OPENING HOURS LAST", descrip, rsapert.Fields("nombre").Value.ToString & " - (" & particion & ")", ademco_id, fecha_sistema, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", tecnologia_, id_server, Nothing})
                                        Else
                                            hist_dat_id({cuenta_mst, num_part, codigo, "APERTURA PASADA DE HORARIO", descrip, rsapert.Fields("nombre").Value.ToString & " - (" & particion & ")", ademco_id, fecha_sistema, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", tecnologia_, id_server, Nothing})
                                        End If
                                        encontrado = True
                                        varios_apertura(cuenta_mst, num_part, ademco_id, fecha_sistema)
                                    End If
                                    rsdeshabilita.Close()

                                    If idioma = "English" Then
                                        ' The queue and history rows in this branch carry descrip
                                        ' as priority, while this notification passes "2".
                                        Dim msg_to_send() As String = {cuenta_mst, ademco_id, fecha_sistema, "OPENING HOURS LAST", "2", codigo, rsapert.Fields("nombre").Value.ToString & " - (" & particion & ")", num_part, particion, "", "", param_array(0), param_array(1), param_array(2), Nothing}
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(msg_to_send)
                                    Else
                                        Dim msg_to_send() As String = {cuenta_mst, ademco_id, fecha_sistema, "APERTURA PASADA DE HORARIO", "2", codigo, rsapert.Fields("nombre").Value.ToString & " - (" & particion & ")", num_part, particion, "", "", param_array(0), param_array(1), param_array(2), Nothing}
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(msg_to_send)
                                    End If
                                Else
                                    '-----------------------------------------DEFAULT----------------------------------------------
                                    rsdeshabilita = New Recordset
                                    ' In the default branch the incoming zona is used as the event
                                    ' text and descrip as the priority. That is why only the
                                    ' history note, not the queue row, depends on idioma.
                                    rsdeshabilita.Open("select * from deshabilita_est where numero = '" & Replace(CStr(hora_sistema), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                    If rsdeshabilita.EOF Then
                                        temp_dat_id_m6({cuenta_mst, ademco_id, fecha_sistema, zona, descrip, codigo & " - (" & grupo & ")", rsapert.Fields("nombre").Value.ToString & " - (" & particion & ")", num_part, hora_sistema, "O", forma, tecnologia_, id_server, "", Nothing})
                                        encontrado = True
                                        If varios_apertura(cuenta_mst, num_part, ademco_id, fecha_sistema) Then

                                        End If
                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id({cuenta_mst, num_part, codigo, zona, descrip, rsapert.Fields("nombre").Value.ToString & " - (" & particion & ")", ademco_id, fecha_sistema, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", tecnologia_, id_server, Nothing})
                                        Else
                                            hist_dat_id({cuenta_mst, num_part, codigo, zona, descrip, rsapert.Fields("nombre").Value.ToString & " - (" & particion & ")", ademco_id, fecha_sistema, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", tecnologia_, id_server, Nothing})
                                        End If
                                        encontrado = True
                                        varios_apertura(cuenta_mst, num_part, ademco_id, fecha_sistema)
                                    End If
                                    rsdeshabilita.Close()
                                    ' One array serves both languages here, because zona and
                                    ' descrip come from the caller.
                                    Dim msg_to_send() As String = {cuenta_mst, ademco_id, fecha_sistema, zona, descrip, codigo, rsapert.Fields("nombre").Value.ToString & " - (" & particion & ")", num_part, particion, "", "", param_array(0), param_array(1), param_array(2), Nothing}
                                    thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(msg_to_send)
                                End If
                                ' encontrado is already set once the event was queued or filed,
                                ' so an exception after that does not let the fallback below
                                ' queue and notify the same event a second time.
                                encontrado = True
                                ' Leaving the loop after the first accepted user keeps one event
                                ' from being queued and notified once per matching user.
                                Exit Do
                            End If
                            ' Reached only for rows rejected by us_zn1_id, because the accepted
                            ' row leaves the loop before this line.
                            rsapert.MoveNext()
                        Loop
                    End If
                End If
            Catch ex As Exception
                ' The handler resets the legacy Err object, closes any lookup still open, and logs
                ' the error. It does not rethrow, so execution continues with the fallback check.
                Err.Clear()
                If Not rsdeshabilita Is Nothing AndAlso rsdeshabilita.State > 0 Then rsdeshabilita.Close()
                ' The trailing 1 in the tag marks the per-user pass. The fallback handlers use 2
                ' and 3. The context carries account, ademco_id, num_part, codigo, fecha_sistema
                ' and evento, in that order.
                errors_log(ex.Message, "Servicio Eventos - Module2.6 - aperturaCID 1" & cuenta_mst & " - " & ademco_id & " num_part: " & num_part & " codigo: " & codigo & " particion:" & fecha_sistema & " descrip: " & evento)
            End Try

            ' Reached when grupo_eve was too long, verifica_evento said no, no user matched, or an
            ' exception struck before encontrado was set.
            If Not encontrado Then
                ' This call sits outside the inner Try blocks. An exception thrown here goes to
                ' the outer handler, which skips the rsapert.Close on the normal path.
                If fuera_apert(cuenta_mst, num_part) Then
                    Try
                        rsdeshabilita = New Recordset
                        rsdeshabilita.Open("select * from deshabilita_est where numero = '" & Replace(CStr(hora_sistema), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If rsdeshabilita.EOF Then
                            If idioma = "English" Then
                                ' The fallback has no user row, so slot 6 is built from the
                                ' incoming evento. For example, evento "X" with particion 3 gives
                                ' "X - (3)".
                                temp_dat_id_m6({cuenta_mst, ademco_id, fecha_sistema, "OPENING AFTER HOURS", "2", codigo & " - (" & grupo & ")", evento & " - (" & particion & ")", num_part, hora_sistema, "O", forma, tecnologia_, id_server, "", Nothing})
                            Else
                                temp_dat_id_m6({cuenta_mst, ademco_id, fecha_sistema, "APERTURA FUERA DE HORARIO", "2", codigo & " - (" & grupo & ")", evento & " - (" & particion & ")", num_part, hora_sistema, "O", forma, tecnologia_, id_server, "", Nothing})
                            End If
                            If varios_apertura(cuenta_mst, num_part, ademco_id, fecha_sistema) Then

                            End If
                        Else
                            If idioma = "English" Then
                                ' The history rows mirror the user path, with evento in place of
                                ' the user name.
                                hist_dat_id({cuenta_mst, num_part, codigo, "OPENING AFTER HOURS", "2", evento & " - (" & particion & ")", ademco_id, fecha_sistema, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", tecnologia_, id_server, Nothing})
                            Else
                                hist_dat_id({cuenta_mst, num_part, codigo, "APERTURA FUERA DE HORARIO", "2", evento & " - (" & particion & ")", ademco_id, fecha_sistema, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", tecnologia_, id_server, Nothing})
                            End If
                            varios_apertura(cuenta_mst, num_part, ademco_id, fecha_sistema)
                        End If
                        rsdeshabilita.Close()
                        If idioma = "English" Then
                            ' The after-hours notification in the fallback passes "2" as priority,
                            ' the same as its queue row.
                            Dim msg_to_send() As String = {cuenta_mst, ademco_id, fecha_sistema, "OPENING AFTER HOURS", "2", codigo, evento & " - (" & particion & ")", num_part, particion, "", "", param_array(0), param_array(1), param_array(2), Nothing}
                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(msg_to_send)
                        Else
                            Dim msg_to_send() As String = {cuenta_mst, ademco_id, fecha_sistema, "APERTURA FUERA DE HORARIO", "2", codigo, evento & " - (" & particion & ")", num_part, particion, "", "", param_array(0), param_array(1), param_array(2), Nothing}
                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(msg_to_send)
                        End If
                    Catch ex As Exception
                        Err.Clear()
                        If Not rsdeshabilita Is Nothing AndAlso rsdeshabilita.State > 0 Then rsdeshabilita.Close()
                        errors_log(ex.Message, "Servicio Eventos - Module2.6 - aperturaCID 2" & cuenta_mst & " - " & ademco_id & " num_part: " & num_part & " codigo: " & codigo & " particion:" & fecha_sistema & " descrip: " & evento)
                    End Try
                Else
                    Try
                        ' Unlike the after-hours test at 156, this test is inside the Try, so a
                        ' failure here is logged under tag 3 and does not reach the outer handler.
                        If pasada_apert(cuenta_mst, num_part) Then
                            rsdeshabilita = New Recordset
                            rsdeshabilita.Open("select * from deshabilita_est where numero = '" & Replace(CStr(hora_sistema), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            If rsdeshabilita.EOF Then
                                If idioma = "English" Then
                                    ' English passes descrip as priority here, the same as the
                                    ' Spanish row below.
                                    temp_dat_id_m6({cuenta_mst, ademco_id, fecha_sistema, "OPENING HOURS LAST", descrip, codigo & " - (" & grupo & ")", evento & " - (" & particion & ")", num_part, hora_sistema, "O", forma, tecnologia_, id_server, "", Nothing})
                                Else
                                    temp_dat_id_m6({cuenta_mst, ademco_id, fecha_sistema, "APERTURA PASADA DE HORARIO", descrip, codigo & " - (" & grupo & ")", evento & " - (" & particion & ")", num_part, hora_sistema, "O", forma, tecnologia_, id_server, "", Nothing})
                                End If
                                If varios_apertura(cuenta_mst, num_part, ademco_id, fecha_sistema) Then

                                End If
                            Else
                                If idioma = "English" Then
                                    hist_dat_id({cuenta_mst, num_part, codigo, "OPENING HOURS LAST", descrip, evento & " - (" & particion & ")", ademco_id, fecha_sistema, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", tecnologia_, id_server, Nothing})
                                Else
                                    hist_dat_id({cuenta_mst, num_part, codigo, "APERTURA PASADA DE HORARIO", descrip, evento & " - (" & particion & ")", ademco_id, fecha_sistema, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", tecnologia_, id_server, Nothing})
                                End If
                                varios_apertura(cuenta_mst, num_part, ademco_id, fecha_sistema)
                            End If
                            rsdeshabilita.Close()
                            If idioma = "English" Then
                                ' In this branch both the queue row and the notification carry
                                ' descrip as priority.
                                Dim msg_to_send() As String = {cuenta_mst, ademco_id, fecha_sistema, "OPENING HOURS LAST", descrip, codigo, evento & " - (" & particion & ")", num_part, particion, "", "", param_array(0), param_array(1), param_array(2), Nothing}
                                thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(msg_to_send)
                            Else
                                Dim msg_to_send() As String = {cuenta_mst, ademco_id, fecha_sistema, "APERTURA PASADA DE HORARIO", descrip, codigo, evento & " - (" & particion & ")", num_part, particion, "", "", param_array(0), param_array(1), param_array(2), Nothing}
                                thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(msg_to_send)
                            End If
                        Else
                            rsdeshabilita = New Recordset
                            ' Default fallback: zona and descrip pass through unchanged, as in the
                            ' user default branch.
                            rsdeshabilita.Open("select * from deshabilita_est where numero = '" & Replace(CStr(hora_sistema), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            If rsdeshabilita.EOF Then
                                temp_dat_id_m6({cuenta_mst, ademco_id, fecha_sistema, zona, descrip, codigo & " - (" & grupo & ")", evento & " - (" & particion & ")", num_part, hora_sistema, "O", forma, tecnologia_, id_server, "", Nothing})
                                If varios_apertura(cuenta_mst, num_part, ademco_id, fecha_sistema) Then

                                End If
                            Else
                                If idioma = "English" Then
                                    hist_dat_id({cuenta_mst, num_part, codigo, zona, descrip, evento & " - (" & particion & ")", ademco_id, fecha_sistema, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", tecnologia_, id_server, Nothing})
                                Else
                                    hist_dat_id({cuenta_mst, num_part, codigo, zona, descrip, evento & " - (" & particion & ")", ademco_id, fecha_sistema, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", tecnologia_, id_server, Nothing})
                                End If
                                varios_apertura(cuenta_mst, num_part, ademco_id, fecha_sistema)
                            End If
                            rsdeshabilita.Close()
                            ' Sent after rsdeshabilita is closed, matching the order used in the
                            ' other branches.
                            Dim msg_to_send() As String = {cuenta_mst, ademco_id, fecha_sistema, zona, descrip, codigo, evento & " - (" & particion & ")", num_part, particion, "", "", param_array(0), param_array(1), param_array(2), Nothing}
                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(msg_to_send)
                        End If
                    Catch ex As Exception
                        Err.Clear()
                        If Not rsdeshabilita Is Nothing AndAlso rsdeshabilita.State > 0 Then rsdeshabilita.Close()
                        ' Tag 3 covers both the past-hours and the default fallback branches,
                        ' because they share this handler.
                        errors_log(ex.Message, "Servicio Eventos - Module2.6 - aperturaCID 3" & cuenta_mst & " - " & ademco_id & " num_part: " & num_part & " codigo: " & codigo & " particion:" & fecha_sistema & " descrip: " & evento)
                    End Try
                End If
            End If

            ' Closed only on the normal path. An exception in the outer Try leaves the cleanup to
            ' the handler below.
            rsapert.Close()

        Catch ex As Exception
            Err.Clear()
            ' Guards against rsapert being Nothing or already closed, because State 0 means
            ' closed. Calling Close on a closed ADO recordset would raise a second error inside
            ' the handler.
            If Not rsapert Is Nothing Then
                If rsapert.State > 0 Then
                    ' Any filter is cleared before closing. Setting the reference to Nothing
                    ' afterwards drops the COM object.
                    rsapert.Filter = ""
                    rsapert.Close()
                End If
                rsapert = Nothing
            End If
            ' Failures that reach here are written both to errors_log and to the Windows event
            ' log. The event log entry carries only the event code.
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - apertura_CID")
            eventlog_control.WriteEntry("Module2.6 - apertura_CID " & codigo)
        End Try
    End Sub


End Module
