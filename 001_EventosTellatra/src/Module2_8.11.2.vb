' Handles an alarm "opening" event for one account and partition, picking its label and its route,
' then starting a notification. The 16-slot input array is unpacked, and the users of the account
' and partition are looked up. The first user whose zone matches decides an after-hours,
' past-hours or ordinary opening, built around that user's name. If no user handles it, the same
' choice is made using descrip in place of a user name. In every route, numero is looked up in
' deshabilita_est. With no matching row, the event goes to temp_dat_id_m8; otherwise it is written
' to history through hist_dat_id_m8. varios_apertura is then called, and
' verifica_group_sms_mail_notify runs on a new thread held in the shared thread_sms_whats field.
' The shared dbs connection and idioma setting are used throughout.
Imports System.Configuration.Install
Imports System.ServiceProcess
Imports ADODB
Imports System.Threading
Imports System.Net.Mail

Partial Module Module2_8

    ''' <summary>
    ''' The array needs at least 16 slots, indices 0 to 15. The unpacking runs before the outer Try,
    ''' so a shorter array raises an exception in the caller instead of being logged here.
    ''' </summary>
    Private Sub apertura_CID(ByVal array_apertura_m8 As Object())
        Dim cuenta = array_apertura_m8(0)
        Dim num_part = array_apertura_m8(1)
        Dim codigo = array_apertura_m8(2)
        Dim zona = array_apertura_m8(3)
        Dim evento = array_apertura_m8(4)
        Dim prioridad = array_apertura_m8(5)
        Dim descrip = array_apertura_m8(6)
        Dim nombre_cta = array_apertura_m8(7)
        Dim particion = array_apertura_m8(8)
        Dim numero = array_apertura_m8(9)
        Dim desc_codigo = array_apertura_m8(10)
        Dim extra_1 = array_apertura_m8(11)
        Dim extra_2 = array_apertura_m8(12)
        Dim extra_3 = array_apertura_m8(13)
        ' Slot 14 only acts as a gate: the per-user path runs only when its length is under 3. Len
        ' of Nothing or "" is 0, so an empty slot passes.
        Dim dato_14 = array_apertura_m8(14)
        Dim zona_alterna = array_apertura_m8(15)

        Dim rs_usr As New Recordset
        Dim rs_desh As Recordset
        Dim evento_registrado As Boolean = False
        ' The array has four slots, indices 0 to 3. Only the first three are set to "", and only
        ' those three are passed on to the notification thread.
        Dim datos_sms(3) As String
        datos_sms(0) = ""
        datos_sms(1) = ""
        datos_sms(2) = ""

        Try

            ' A zero zone falls back to the alternate zone. For example, zona "000" gives Val 0,
            ' so with zona_alterna 5 the zone becomes 5. Val("") is also 0, so an empty zone is
            ' replaced the same way.
            If Val(zona) = 0 And zona_alterna > 0 Then
                zona = zona_alterna
            End If


            rs_usr = New Recordset()
            ' Single quotes are doubled before being put into the SQL text, so O'X becomes O''X.
            ' Appending "" turns a Nothing value into an empty string first.
            rs_usr.Open("select * from usuarios where cuenta_mst = '" & Replace(cuenta & "", "'", "''") & "' and num_part = '" & Replace(num_part & "", "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)


            Try


                If Len(dato_14) < 3 Then


                    ' If verifica_evento rejects the code and event, no user is examined. Control
                    ' then falls through to the descrip-based path below.
                    If verifica_evento(codigo, evento) Then
                        ' Users are scanned in recordset order, and only the first one whose zone
                        ' check passes is used. After that user's event, the GoTo at the end of
                        ' this block leaves the loop, so at most one user-based event is produced
                        ' per call.
                        While rs_usr.EOF = False

                            If us_zn1_id(rs_usr.Fields("usr").Value.ToString(), zona) Then

                                ' The classification order matters: after hours is tested first,
                                ' then past hours. Only if neither applies is the opening recorded
                                ' with the incoming evento and prioridad.
                                If fuera_apert(cuenta, num_part) Then

                                    rs_desh = New Recordset

                                    ' Each route runs this same lookup. A row for numero means the
                                    ' event skips temp_dat_id_m8 and goes straight to history.
                                    rs_desh.Open("select * from deshabilita_est where numero = '" & Replace(numero & "", "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)


                                    If rs_desh.EOF Then ' NO ESTA DESHABILITADO
                                        ' Only the exact value "English" selects English labels;
                                        ' any other idioma gets the Spanish text.
                                        If idioma = "English" Then
                                            ' The user field is built as name plus zone, e.g.
                                            ' "name - (3)". The code field becomes "codigo -
                                            ' (desc_codigo)". The after-hours label always carries
                                            ' priority "2", whatever prioridad holds.
                                            temp_dat_id_m8(New String() {cuenta, nombre_cta, particion, "OPENING AFTER HOURS", "2", codigo & " - (" & desc_codigo & ")", rs_usr.Fields("nombre").Value.ToString() & " - (" & zona & ")", num_part, numero, "O", extra_1, extra_2, extra_3, "", Nothing})
                                        Else
                                            temp_dat_id_m8(New String() {cuenta, nombre_cta, particion, "APERTURA FUERA DE HORARIO", "2", codigo & " - (" & desc_codigo & ")", rs_usr.Fields("nombre").Value.ToString() & " - (" & zona & ")", num_part, numero, "O", extra_1, extra_2, extra_3, "", Nothing})
                                        End If
                                        ' The flag is set after the record call returns. If
                                        ' varios_apertura or the notification later throws, the
                                        ' catch sees the flag and skips the descrip path, so the
                                        ' event is not produced twice.
                                        evento_registrado = True
                                        ' varios_apertura is called in both branches, after either
                                        ' the queue call or the history call.
                                        If varios_apertura(cuenta, num_part, nombre_cta, particion) Then

                                        End If
                                    Else
                                        If idioma = "English" Then
                                            ' The history record gets the current local time as
                                            ' HH:mm:ss and the date as day/month/year. It also
                                            ' gets a fixed automatic-dispatch note in place of
                                            ' extra_1.
                                            hist_dat_id_m8(New String() {cuenta, num_part, codigo, "OPENING AFTER HOURS", "2", rs_usr.Fields("nombre").Value.ToString() & " - (" & zona & ")", nombre_cta, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", extra_2, extra_3, Nothing})
                                        Else
                                            hist_dat_id_m8(New String() {cuenta, num_part, codigo, "APERTURA FUERA DE HORARIO", "2", rs_usr.Fields("nombre").Value.ToString() & " - (" & zona & ")", nombre_cta, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", extra_2, extra_3, Nothing})
                                        End If

                                        evento_registrado = True
                                        varios_apertura(cuenta, num_part, nombre_cta, particion)

                                    End If
                                    ' The lookup recordset is closed before the notification
                                    ' thread starts. This leaves State at 0, so the guarded Close
                                    ' in the catch below does not run a second time.
                                    rs_desh.Close()

                                    If idioma = "English" Then
                                        ' thread_sms_whats is a shared field that is overwritten
                                        ' on every call. The thread is started and not waited on,
                                        ' so this method can finish before the notification does.
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {cuenta, nombre_cta, particion, "OPENING AFTER HOURS", "2", codigo, rs_usr.Fields("nombre").Value.ToString() & " - (" & zona & ")", num_part, zona, "", "", datos_sms(0), datos_sms(1), datos_sms(2), Nothing})
                                    Else
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {cuenta, nombre_cta, particion, "APERTURA FUERA DE HORARIO", "2", codigo, rs_usr.Fields("nombre").Value.ToString() & " - (" & zona & ")", num_part, zona, "", "", datos_sms(0), datos_sms(1), datos_sms(2), Nothing})
                                    End If

                                ElseIf pasada_apert(cuenta, num_part) Then

                                    rs_desh = New Recordset

                                    rs_desh.Open("select * from deshabilita_est where numero = '" & Replace(numero & "", "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)


                                    If rs_desh.EOF Then ' NO ESTA DESHABILITADO 
                                        If idioma = "English" Then
                                            ' Past-hours openings keep the incoming prioridad for
                                            ' the record. The notification a few lines below
                                            ' passes "2" instead.
                                            temp_dat_id_m8(New String() {cuenta, nombre_cta, particion, "OPENING HOURS LAST", prioridad, codigo & " - (" & desc_codigo & ")", rs_usr.Fields("nombre").Value.ToString() & " - (" & zona & ")", num_part, numero, "O", extra_1, extra_2, extra_3, "", Nothing})
                                        Else
                                            temp_dat_id_m8(New String() {cuenta, nombre_cta, particion, "APERTURA PASADA DE HORARIO", prioridad, codigo & " - (" & desc_codigo & ")", rs_usr.Fields("nombre").Value.ToString() & " - (" & zona & ")", num_part, numero, "O", extra_1, extra_2, extra_3, "", Nothing})
                                        End If
                                        evento_registrado = True
                                        If varios_apertura(cuenta, num_part, nombre_cta, particion) Then

                                        End If
                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id_m8(New String() {cuenta, num_part, codigo, "OPENING HOURS LAST", prioridad, rs_usr.Fields("nombre").Value.ToString() & " - (" & zona & ")", nombre_cta, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", extra_2, extra_3, Nothing})
                                        Else
                                            hist_dat_id_m8(New String() {cuenta, num_part, codigo, "APERTURA PASADA DE HORARIO", prioridad, rs_usr.Fields("nombre").Value.ToString() & " - (" & zona & ")", nombre_cta, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", extra_2, extra_3, Nothing})
                                        End If

                                        evento_registrado = True
                                        varios_apertura(cuenta, num_part, nombre_cta, particion)

                                    End If
                                    rs_desh.Close()

                                    If idioma = "English" Then
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {cuenta, nombre_cta, particion, "OPENING HOURS LAST", "2", codigo, rs_usr.Fields("nombre").Value.ToString() & " - (" & zona & ")", num_part, zona, "", "", datos_sms(0), datos_sms(1), datos_sms(2), Nothing})
                                    Else
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {cuenta, nombre_cta, particion, "APERTURA PASADA DE HORARIO", "2", codigo, rs_usr.Fields("nombre").Value.ToString() & " - (" & zona & ")", num_part, zona, "", "", datos_sms(0), datos_sms(1), datos_sms(2), Nothing})
                                    End If

                                Else


                                    rs_desh = New Recordset

                                    rs_desh.Open("select * from deshabilita_est where numero = '" & Replace(numero & "", "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)


                                    If rs_desh.EOF Then
                                        ' An ordinary opening uses the incoming evento text as its
                                        ' label, with no language switch.
                                        temp_dat_id_m8(New String() {cuenta, nombre_cta, particion, evento, prioridad, codigo & " - (" & desc_codigo & ")", rs_usr.Fields("nombre").Value.ToString() & " - (" & zona & ")", num_part, numero, "O", extra_1, extra_2, extra_3, "", Nothing})
                                        evento_registrado = True
                                        If varios_apertura(cuenta, num_part, nombre_cta, particion) Then

                                        End If
                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id_m8(New String() {cuenta, num_part, codigo, evento, prioridad, rs_usr.Fields("nombre").Value.ToString() & " - (" & zona & ")", nombre_cta, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", extra_2, extra_3, Nothing})
                                        Else
                                            hist_dat_id_m8(New String() {cuenta, num_part, codigo, evento, prioridad, rs_usr.Fields("nombre").Value.ToString() & " - (" & zona & ")", nombre_cta, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", extra_2, extra_3, Nothing})
                                        End If

                                        evento_registrado = True
                                        varios_apertura(cuenta, num_part, nombre_cta, particion)

                                    End If
                                    rs_desh.Close()

                                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                    ' Here the notification carries prioridad, matching the
                                    ' record.
                                    thread_sms_whats.Start(New String() {cuenta, nombre_cta, particion, evento, prioridad, codigo, rs_usr.Fields("nombre").Value.ToString() & " - (" & zona & ")", num_part, zona, "", "", datos_sms(0), datos_sms(1), datos_sms(2), Nothing})

                                End If
                                ' Jumps past the descrip-based path and straight to closing the
                                ' user recordset.
                                GoTo cierre_rs
                            End If
                            ' Users whose zone does not match are skipped. If none matches, the
                            ' loop ends with nothing recorded and execution reaches the descrip
                            ' path.
                            rs_usr.MoveNext()
                        End While
                    End If

                End If
            Catch ex As Exception
                ' Clears the VB Err object so its state does not carry into later statements. An
                ' exception in the per-user path is logged here, and unless the user's event was
                ' already recorded, execution continues into the descrip-based path.
                Err().Clear()
                ' rs_desh is still Nothing if the failure came before any lookup was created. An
                ' open one is closed so it is not left holding the connection.
                If Not rs_desh Is Nothing AndAlso rs_desh.State > 0 Then rs_desh.Close()
                ' The "1" suffix marks the per-user block. The account, partition, code and
                ' descrip are added to help trace the event.
                errors_log(ex.Message, "Servicio Eventos - Module2.8 - aperturaCID 1" & cuenta & " - " & nombre_cta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                ' When a user event was already recorded, the descrip path is skipped, even though
                ' the rest of the user path failed.
                If evento_registrado Then GoTo cierre_rs
            End Try

            ' Reached when the per-user path recorded nothing, or failed before recording. Here
            ' descrip takes the place of the user name, e.g. "descrip - (zone)".
            If fuera_apert(cuenta, num_part) Then 'fuera del horario

                ' The after-hours fallback has its own Try. Whether it succeeds or fails, the GoTo
                ' after it prevents the past-hours and ordinary checks from also running.
                Try

                    rs_desh = New Recordset

                    rs_desh.Open("select * from deshabilita_est where numero = '" & Replace(numero & "", "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)


                    If rs_desh.EOF Then ' NO ESTA DESHABILITADO
                        If idioma = "English" Then
                            temp_dat_id_m8(New String() {cuenta, nombre_cta, particion, "OPENING AFTER HOURS", "2", codigo & " - (" & desc_codigo & ")", descrip & " - (" & zona & ")", num_part, numero, "O", extra_1, extra_2, extra_3, "", Nothing})
                        Else
                            temp_dat_id_m8(New String() {cuenta, nombre_cta, particion, "APERTURA FUERA DE HORARIO", "2", codigo & " - (" & desc_codigo & ")", descrip & " - (" & zona & ")", num_part, numero, "O", extra_1, extra_2, extra_3, "", Nothing})
                        End If
                        ' As in the user path, varios_apertura is called after both the queue call
                        ' and the history call.
                        If varios_apertura(cuenta, num_part, nombre_cta, particion) Then

                        End If
                    Else
                        If idioma = "English" Then
                            ' The label is descrip plus zone, e.g. "descrip - (3)".
                            hist_dat_id_m8(New String() {cuenta, num_part, codigo, "OPENING AFTER HOURS", "2", descrip & " - (" & zona & ")", nombre_cta, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", extra_2, extra_3, Nothing})
                        Else
                            hist_dat_id_m8(New String() {cuenta, num_part, codigo, "APERTURA FUERA DE HORARIO", "2", descrip & " - (" & zona & ")", nombre_cta, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", extra_2, extra_3, Nothing})
                        End If

                        varios_apertura(cuenta, num_part, nombre_cta, particion)

                    End If
                    rs_desh.Close()


                    If idioma = "English" Then
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {cuenta, nombre_cta, particion, "OPENING AFTER HOURS", "2", codigo, descrip & " - (" & zona & ")", num_part, zona, "", "", datos_sms(0), datos_sms(1), datos_sms(2), Nothing})
                    Else
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {cuenta, nombre_cta, particion, "APERTURA FUERA DE HORARIO", "2", codigo, descrip & " - (" & zona & ")", num_part, zona, "", "", datos_sms(0), datos_sms(1), datos_sms(2), Nothing})
                    End If

                Catch ex As Exception
                    Err().Clear()
                    If Not rs_desh Is Nothing AndAlso rs_desh.State > 0 Then rs_desh.Close()
                    ' The "2" suffix identifies the after-hours fallback in the error log.
                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - aperturaCID 2" & cuenta & " - " & nombre_cta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                End Try
                GoTo cierre_rs

            End If

            ' Reached only when fuera_apert returned False for this account and partition. Unlike
            ' the user path, past-hours notifications here pass prioridad rather than "2".
            Try


                If pasada_apert(cuenta, num_part) Then 'pasada del horario

                    rs_desh = New Recordset

                    rs_desh.Open("select * from deshabilita_est where numero = '" & Replace(numero & "", "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)


                    If rs_desh.EOF Then ' NO ESTA DESHABILITADO
                        If idioma = "English" Then
                            temp_dat_id_m8(New String() {cuenta, nombre_cta, particion, "OPENING HOURS LAST", prioridad, codigo & " - (" & desc_codigo & ")", descrip & " - (" & zona & ")", num_part, numero, "O", extra_1, extra_2, extra_3, "", Nothing})
                        Else
                            temp_dat_id_m8(New String() {cuenta, nombre_cta, particion, "APERTURA PASADA DE HORARIO", prioridad, codigo & " - (" & desc_codigo & ")", descrip & " - (" & zona & ")", num_part, numero, "O", extra_1, extra_2, extra_3, "", Nothing})
                        End If
                        If varios_apertura(cuenta, num_part, nombre_cta, particion) Then

                        End If
                    Else
                        If idioma = "English" Then
                            hist_dat_id_m8(New String() {cuenta, num_part, codigo, "OPENING HOURS LAST", prioridad, descrip & " - (" & zona & ")", nombre_cta, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", extra_2, extra_3, Nothing})
                        Else
                            hist_dat_id_m8(New String() {cuenta, num_part, codigo, "APERTURA PASADA DE HORARIO", prioridad, descrip & " - (" & zona & ")", nombre_cta, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", extra_2, extra_3, Nothing})
                        End If

                        varios_apertura(cuenta, num_part, nombre_cta, particion)

                    End If
                    rs_desh.Close()

                    If idioma = "English" Then
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {cuenta, nombre_cta, particion, "OPENING HOURS LAST", prioridad, codigo, descrip & " - (" & zona & ")", num_part, zona, "", "", datos_sms(0), datos_sms(1), datos_sms(2), Nothing})
                    Else
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {cuenta, nombre_cta, particion, "APERTURA PASADA DE HORARIO", prioridad, codigo, descrip & " - (" & zona & ")", num_part, zona, "", "", datos_sms(0), datos_sms(1), datos_sms(2), Nothing})
                    End If
                Else

                    rs_desh = New Recordset

                    rs_desh.Open("select * from deshabilita_est where numero = '" & Replace(numero & "", "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)


                    If rs_desh.EOF Then
                        ' As in the user path, the ordinary label is the incoming evento text,
                        ' used for both languages.
                        temp_dat_id_m8(New String() {cuenta, nombre_cta, particion, evento, prioridad, codigo & " - (" & desc_codigo & ")", descrip & " - (" & zona & ")", num_part, numero, "O", extra_1, extra_2, extra_3, "", Nothing})
                        If varios_apertura(cuenta, num_part, nombre_cta, particion) Then

                        End If
                    Else
                        If idioma = "English" Then
                            hist_dat_id_m8(New String() {cuenta, num_part, codigo, evento, prioridad, descrip & " - (" & zona & ")", nombre_cta, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", extra_2, extra_3, Nothing})
                        Else
                            hist_dat_id_m8(New String() {cuenta, num_part, codigo, evento, prioridad, descrip & " - (" & zona & ")", nombre_cta, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", extra_2, extra_3, Nothing})
                        End If

                        ' The history branch also calls varios_apertura, so every route ends with
                        ' that call.
                        varios_apertura(cuenta, num_part, nombre_cta, particion)

                    End If
                    rs_desh.Close()

                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                    ' In this route the notification is sent for both the queued and the history
                    ' cases.
                    thread_sms_whats.Start(New String() {cuenta, nombre_cta, particion, evento, prioridad, codigo, descrip & " - (" & zona & ")", num_part, zona, "", "", datos_sms(0), datos_sms(1), datos_sms(2), Nothing})

                End If
            Catch ex As Exception
                Err().Clear()
                If Not rs_desh Is Nothing AndAlso rs_desh.State > 0 Then rs_desh.Close()
                ' The "3" suffix identifies the past-hours or ordinary fallback block.
                errors_log(ex.Message, "Servicio Eventos - Module2.8 - aperturaCID 3" & cuenta & " - " & nombre_cta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
            End Try


' Reached by the GoTo from the user path, by the GoTo from the after-hours fallback, or by falling
' out of the final Try.
cierre_rs:
            rs_usr.Close()

        Catch ex As Exception
            ' Catches failures outside the inner blocks, such as the user query or the fuera_apert
            ' call in the fallback.
            Err().Clear()

            ' The user recordset is closed only if it is open, its Filter is reset, and the
            ' reference is dropped, whatever point the failure came from.
            If Not rs_usr Is Nothing Then
                If rs_usr.State > 0 Then
                    rs_usr.Filter = ""
                    rs_usr.Close()
                End If
                rs_usr = Nothing
            End If


            errors_log(ex.Message, "Servicio Eventos - Module2.8 - apertura_CID")
            ' Adds a Windows event-log entry with the event code, next to the errors_log record.
            eventlog_control.WriteEntry("Module2.8 - apertura_CID " & codigo)
        End Try


    End Sub


End Module
