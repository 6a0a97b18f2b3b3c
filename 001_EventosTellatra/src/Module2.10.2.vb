' Handles one incoming opening event for an account and partition. It finds the matching user of
' the account and decides whether the opening is after hours, late or normal. It then records the
' event through temp_dat_id_m0, or through hist_dat_id_m0 with an automatic-dispatch text and the
' current time when the customer type has a row in deshabilita_est. After recording, it calls
' varios_apertura and starts a background notification thread. If no user matches, the user name
' is long, verifica_evento rejects the event, or the search fails before recording, the same
' decision runs again with the zone name as the label. The label at the end lets the user path
' skip that fallback once it has recorded the event.
Partial Module Module2

    ''' <summary>
    ''' Expects array_apertura_m0 to hold at least 16 items in the fixed order read below; the reads
    ''' come before the outer Try, so a shorter array throws straight to the caller instead of being
    ''' logged here.
    ''' </summary>
    Private Sub apertura_CID(ByVal array_apertura_m0 As Object())
        Dim cuenta_mst = array_apertura_m0(0)
        Dim num_part = array_apertura_m0(1)
        Dim codigo = array_apertura_m0(2)
        Dim particion = array_apertura_m0(3)
        Dim descrip = array_apertura_m0(4)
        Dim empresa = array_apertura_m0(5)
        Dim nombre_zona = array_apertura_m0(6)
        Dim num_alterno = array_apertura_m0(7)
        Dim nombre = array_apertura_m0(8)
        Dim tipo_cliente = array_apertura_m0(9)
        Dim direccion = array_apertura_m0(10)
        Dim municipio = array_apertura_m0(11)
        Dim estado = array_apertura_m0(12)
        Dim notas = array_apertura_m0(13)
        Dim nombre_usr = array_apertura_m0(14)
        ' numero_orden is only used to fill in a missing partition; it never appears in the
        ' recorded or notified data otherwise.
        Dim numero_orden = array_apertura_m0(15)
        Dim rs As New ADODB.Recordset
        ' Becomes True as soon as the user path has written the event; the inner Catch reads it to
        ' decide whether the fallback still has to record the event.
        Dim evento_registrado As Boolean = False
        ' Stays Nothing until the first deshabilita_est lookup, which is why every Catch tests it
        ' for Nothing before closing it.
        Dim rs3 As ADODB.Recordset
        ' Dim array5(3) gives four slots; the first three are set to empty strings and passed as
        ' elements 11 to 13 of every notification array.
        Dim array5(3) As String

        array5(0) = ""
        array5(1) = ""
        array5(2) = ""

        Try

            ' A partition of "" or "0" gives Val = 0, so with numero_orden = 4 the event is
            ' handled as partition 4; both sides are evaluated because And does not short-circuit.
            If Val(particion) = 0 And numero_orden > 0 Then
                particion = numero_orden
            End If

            rs = New ADODB.Recordset
            ' The & "" turns a missing value into an empty string before Replace doubles any
            ' single quote, and the result holds every user row of this account and partition,
            ' opened read-only.
            rs.Open("select * from usuarios where cuenta_mst = '" & Replace(cuenta_mst & "", "'", "''") & "' and num_part = '" & Replace(num_part & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            Try

                ' Len of a missing or empty name is 0, so only names shorter than 3 characters go
                ' through the user search; longer names fall straight to the fallback below.
                If Len(nombre_usr) < 3 Then

                    ' When verifica_evento returns False the loop is skipped and the event is
                    ' recorded by the fallback with nombre_zona.
                    If verifica_evento(codigo, descrip) Then

                        While Not rs.EOF

                            ' The first user row for which us_zn1_id accepts this partition
                            ' handles the event; rows it rejects are skipped by MoveNext, so at
                            ' most one user is used.
                            If us_zn1_id(rs.Fields("usr").Value.ToString, particion) Then

                                ' fuera_apert is tested before pasada_apert, so an opening that
                                ' meets both conditions is reported only as after hours.
                                If fuera_apert(cuenta_mst, num_part) Then

                                    rs3 = New ADODB.Recordset
                                    ' The lookup on tipo_cliente only chooses between the two
                                    ' recording calls; the notification further down is sent in
                                    ' either case.
                                    rs3.Open("select * from deshabilita_est where numero = '" & Replace(tipo_cliente & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                                    ' EOF means the customer type has no row in deshabilita_est,
                                    ' which sends the event to temp_dat_id_m0 instead of
                                    ' hist_dat_id_m0.
                                    If rs3.EOF Then

                                        If idioma = "English" Then
                                            ' Slot 3 is the label in the chosen language, slot 4
                                            ' is fixed at "2", and slot 5 joins code and address.
                                            ' For example, "R401" and "North gate" give "R401 -
                                            ' (North gate)". Slot 6 joins the user name and
                                            ' partition, as in "ADMIN - (3)".
                                            Call temp_dat_id_m0(New String(14) {cuenta_mst, num_alterno, nombre, "OPENING AFTER HOURS", "2", codigo & " - (" & direccion & ")", rs.Fields("nombre").Value.ToString & " - (" & particion & ")", num_part, tipo_cliente, "O", municipio, estado, notas, "", Nothing})
                                        Else
                                            Call temp_dat_id_m0(New String(14) {cuenta_mst, num_alterno, nombre, "APERTURA FUERA DE HORARIO", "2", codigo & " - (" & direccion & ")", rs.Fields("nombre").Value.ToString & " - (" & particion & ")", num_part, tipo_cliente, "O", municipio, estado, notas, "", Nothing})
                                        End If
                                        ' Set only after the recording call returns, so an
                                        ' exception inside temp_dat_id_m0 still lets the fallback
                                        ' run.
                                        evento_registrado = True

                                        ' varios_apertura is called with the same four arguments
                                        ' in both branches; here the empty If means its Boolean
                                        ' result changes nothing.
                                        If varios_apertura(cuenta_mst, num_part, num_alterno, nombre) Then
                                        End If

                                    Else

                                        If idioma = "English" Then
                                            ' The hist array carries the time as HH:mm:ss and the
                                            ' date as dd/MM/yyyy; converting to UTC and back to
                                            ' local leaves the local clock time. Slot 10 holds the
                                            ' fixed automatic-dispatch text in the chosen
                                            ' language.
                                            Call hist_dat_id_m0(New String(13) {cuenta_mst, num_part, codigo, "OPENING AFTER HOURS", "2", rs.Fields("nombre").Value.ToString & " - (" & particion & ")", num_alterno, nombre, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", estado, notas, Nothing})
                                        Else
                                            Call hist_dat_id_m0(New String(13) {cuenta_mst, num_part, codigo, "APERTURA FUERA DE HORARIO", "2", rs.Fields("nombre").Value.ToString & " - (" & particion & ")", num_alterno, nombre, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", estado, notas, Nothing})
                                        End If
                                        evento_registrado = True

                                        Call varios_apertura(cuenta_mst, num_part, num_alterno, nombre)

                                    End If

                                    ' Closed before the thread starts; the thread receives only
                                    ' strings copied from this row and the inputs.
                                    rs3.Close()

                                    If idioma = "English" Then
                                        ' thread_sms_whats is a shared field that each call
                                        ' overwrites. The method starts the thread and returns
                                        ' without waiting, passing the bare codigo in slot 5, the
                                        ' partition in slot 8, and empty strings in slots 9 to 13.
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String(14) {cuenta_mst, num_alterno, nombre, "OPENING AFTER HOURS", "2", codigo, rs.Fields("nombre").Value.ToString & " - (" & particion & ")", num_part, particion, "", "", array5(0), array5(1), array5(2), Nothing})
                                    Else
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String(14) {cuenta_mst, num_alterno, nombre, "APERTURA FUERA DE HORARIO", "2", codigo, rs.Fields("nombre").Value.ToString & " - (" & particion & ")", num_part, particion, "", "", array5(0), array5(1), array5(2), Nothing})
                                    End If

                                Else

                                    ' Reached only when fuera_apert returned False for this
                                    ' account and partition.
                                    If pasada_apert(cuenta_mst, num_part) Then

                                        rs3 = New ADODB.Recordset
                                        rs3.Open("select * from deshabilita_est where numero = '" & Replace(tipo_cliente & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                                        If rs3.EOF Then

                                            If idioma = "English" Then
                                                ' In the late case slot 4 carries empresa, where the
                                                ' after-hours case passes the fixed "2".
                                                Call temp_dat_id_m0(New String(14) {cuenta_mst, num_alterno, nombre, "OPENING HOURS LAST", empresa, codigo & " - (" & direccion & ")", rs.Fields("nombre").Value.ToString & " - (" & particion & ")", num_part, tipo_cliente, "O", municipio, estado, notas, "", Nothing})
                                            Else
                                                Call temp_dat_id_m0(New String(14) {cuenta_mst, num_alterno, nombre, "APERTURA PASADA DE HORARIO", empresa, codigo & " - (" & direccion & ")", rs.Fields("nombre").Value.ToString & " - (" & particion & ")", num_part, tipo_cliente, "O", municipio, estado, notas, "", Nothing})
                                            End If
                                            ' Same rule as the after-hours branch: set only after
                                            ' the recording call has returned.
                                            evento_registrado = True

                                            If varios_apertura(cuenta_mst, num_part, num_alterno, nombre) Then
                                            End If

                                        Else

                                            If idioma = "English" Then
                                                Call hist_dat_id_m0(New String(13) {cuenta_mst, num_part, codigo, "OPENING HOURS LAST", empresa, rs.Fields("nombre").Value.ToString & " - (" & particion & ")", num_alterno, nombre, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", estado, notas, Nothing})
                                            Else
                                                Call hist_dat_id_m0(New String(13) {cuenta_mst, num_part, codigo, "APERTURA PASADA DE HORARIO", empresa, rs.Fields("nombre").Value.ToString & " - (" & particion & ")", num_alterno, nombre, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", estado, notas, Nothing})
                                            End If
                                            evento_registrado = True

                                            Call varios_apertura(cuenta_mst, num_part, num_alterno, nombre)

                                        End If

                                        rs3.Close()

                                        If idioma = "English" Then
                                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                            ' The notification in this late case passes "2" in
                                            ' slot 4, even though the record above used empresa.
                                            thread_sms_whats.Start(New String(14) {cuenta_mst, num_alterno, nombre, "OPENING HOURS LAST", "2", codigo, rs.Fields("nombre").Value.ToString & " - (" & particion & ")", num_part, particion, "", "", array5(0), array5(1), array5(2), Nothing})
                                        Else
                                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                            thread_sms_whats.Start(New String(14) {cuenta_mst, num_alterno, nombre, "APERTURA PASADA DE HORARIO", "2", codigo, rs.Fields("nombre").Value.ToString & " - (" & particion & ")", num_part, particion, "", "", array5(0), array5(1), array5(2), Nothing})
                                        End If

                                    Else

                                        ' Normal opening: neither after hours nor late, so the
                                        ' caller's own descrip becomes the label.
                                        rs3 = New ADODB.Recordset
                                        rs3.Open("select * from deshabilita_est where numero = '" & Replace(tipo_cliente & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                                        If rs3.EOF Then
                                            ' descrip is used as given in both languages; idioma
                                            ' only changes the dispatch text in the hist branch.
                                            Call temp_dat_id_m0(New String(14) {cuenta_mst, num_alterno, nombre, descrip, empresa, codigo & " - (" & direccion & ")", rs.Fields("nombre").Value.ToString & " - (" & particion & ")", num_part, tipo_cliente, "O", municipio, estado, notas, "", Nothing})
                                            evento_registrado = True
                                            If varios_apertura(cuenta_mst, num_part, num_alterno, nombre) Then
                                            End If
                                        Else

                                            If idioma = "English" Then
                                                Call hist_dat_id_m0(New String(13) {cuenta_mst, num_part, codigo, descrip, empresa, rs.Fields("nombre").Value.ToString & " - (" & particion & ")", num_alterno, nombre, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", estado, notas, Nothing})
                                            Else
                                                Call hist_dat_id_m0(New String(13) {cuenta_mst, num_part, codigo, descrip, empresa, rs.Fields("nombre").Value.ToString & " - (" & particion & ")", num_alterno, nombre, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", estado, notas, Nothing})
                                            End If
                                            evento_registrado = True

                                            Call varios_apertura(cuenta_mst, num_part, num_alterno, nombre)

                                        End If

                                        rs3.Close()

                                        ' No language branch is needed here because every value in
                                        ' the array comes from the input or the user row.
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String(14) {cuenta_mst, num_alterno, nombre, descrip, empresa, codigo, rs.Fields("nombre").Value.ToString & " - (" & particion & ")", num_part, particion, "", "", array5(0), array5(1), array5(2), Nothing})

                                    End If

                                End If

                                ' Leaves the loop, skips the remaining users and the fallback, and
                                ' jumps to the label where the users recordset is closed.
                                GoTo aqui_apert_cid

                            End If

                            ' Only reached for rows that us_zn1_id rejected; when the loop runs
                            ' out the code continues into the fallback.
                            rs.MoveNext()

                        End While

                    End If

                End If

            Catch ex As Exception
                ' An exception here ends the user search but does not leave the method. Unless the
                ' event was already recorded, execution continues into the fallback below, which
                ' records the event using nombre_zona.
                Err.Clear()
                ' rs3 may still be Nothing or already closed depending on where the exception came
                ' from; State > 0 means it is open.
                If Not rs3 Is Nothing AndAlso rs3.State > 0 Then rs3.Close()
                ' The tag "aperturaCID 1" marks the user path; tags 2 and 3 below mark the two
                ' fallback blocks, so the log shows which block failed.
                Call errors_log(ex.Message, "Servicio Eventos - Module2.0 - aperturaCID 1" & cuenta_mst & " - " & num_alterno & " num_part: " & num_part & " codigo: " & codigo & " particion:" & nombre & " descrip: " & nombre_zona)
                ' Once the event is recorded, jumping to the label keeps the fallback from
                ' recording it a second time.
                If evento_registrado Then GoTo aqui_apert_cid
            End Try

            ' Fallback path. It runs when no user matched, when nombre_usr had 3 or more
            ' characters, when verifica_evento returned False, or after the exception above when
            ' it came before the event was recorded. It repeats the same after-hours, late and
            ' normal decision, but labels the zone with nombre_zona.
            If fuera_apert(cuenta_mst, num_part) Then

                ' This block has its own Try; a failure is logged with tag 2 and execution goes on
                ' to the label, so the users recordset is still closed.
                Try
                    rs3 = New ADODB.Recordset
                    rs3.Open("select * from deshabilita_est where numero = '" & Replace(tipo_cliente & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    If rs3.EOF Then

                        If idioma = "English" Then
                            ' Slot 6 uses nombre_zona instead of a user name, for example "Zone 4
                            ' - (2)" for zone "Zone 4" and partition 2.
                            Call temp_dat_id_m0(New String(14) {cuenta_mst, num_alterno, nombre, "OPENING AFTER HOURS", "2", codigo & " - (" & direccion & ")", nombre_zona & " - (" & particion & ")", num_part, tipo_cliente, "O", municipio, estado, notas, "", Nothing})
                        Else
                            Call temp_dat_id_m0(New String(14) {cuenta_mst, num_alterno, nombre, "APERTURA FUERA DE HORARIO", "2", codigo & " - (" & direccion & ")", nombre_zona & " - (" & particion & ")", num_part, tipo_cliente, "O", municipio, estado, notas, "", Nothing})
                        End If

                        ' evento_registrado is not set in the fallback because nothing after this
                        ' point reads it.
                        If varios_apertura(cuenta_mst, num_part, num_alterno, nombre) Then
                        End If

                    Else

                        If idioma = "English" Then
                            Call hist_dat_id_m0(New String(13) {cuenta_mst, num_part, codigo, "OPENING AFTER HOURS", "2", nombre_zona & " - (" & particion & ")", num_alterno, nombre, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", estado, notas, Nothing})
                        Else
                            Call hist_dat_id_m0(New String(13) {cuenta_mst, num_part, codigo, "APERTURA FUERA DE HORARIO", "2", nombre_zona & " - (" & particion & ")", num_alterno, nombre, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", estado, notas, Nothing})
                        End If

                        Call varios_apertura(cuenta_mst, num_part, num_alterno, nombre)

                    End If

                    ' Closed before the notification thread starts, in the same order as the user
                    ' path.
                    rs3.Close()

                    If idioma = "English" Then
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        ' The fallback after-hours notification also passes the fixed "2" in slot
                        ' 4 and the bare codigo in slot 5.
                        thread_sms_whats.Start(New String(14) {cuenta_mst, num_alterno, nombre, "OPENING AFTER HOURS", "2", codigo, nombre_zona & " - (" & particion & ")", num_part, particion, "", "", array5(0), array5(1), array5(2), Nothing})
                    Else
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String(14) {cuenta_mst, num_alterno, nombre, "APERTURA FUERA DE HORARIO", "2", codigo, nombre_zona & " - (" & particion & ")", num_part, particion, "", "", array5(0), array5(1), array5(2), Nothing})
                    End If

                Catch ex As Exception
                    Err.Clear()
                    If Not rs3 Is Nothing AndAlso rs3.State > 0 Then rs3.Close()
                    Call errors_log(ex.Message, "Servicio Eventos - Module2.0 - aperturaCID 2" & cuenta_mst & " - " & num_alterno & " num_part: " & num_part & " codigo: " & codigo & " particion:" & nombre & " descrip: " & nombre_zona)
                End Try

            Else

                ' One Try with tag 3 covers both the late and the normal fallback cases.
                Try
                    If pasada_apert(cuenta_mst, num_part) Then

                        rs3 = New ADODB.Recordset
                        rs3.Open("select * from deshabilita_est where numero = '" & Replace(tipo_cliente & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                        If rs3.EOF Then

                            If idioma = "English" Then
                                ' The late fallback passes empresa in slot 4, just as the user
                                ' path does for the late case.
                                Call temp_dat_id_m0(New String(14) {cuenta_mst, num_alterno, nombre, "OPENING HOURS LAST", empresa, codigo & " - (" & direccion & ")", nombre_zona & " - (" & particion & ")", num_part, tipo_cliente, "O", municipio, estado, notas, "", Nothing})
                            Else
                                Call temp_dat_id_m0(New String(14) {cuenta_mst, num_alterno, nombre, "APERTURA PASADA DE HORARIO", empresa, codigo & " - (" & direccion & ")", nombre_zona & " - (" & particion & ")", num_part, tipo_cliente, "O", municipio, estado, notas, "", Nothing})
                            End If

                            If varios_apertura(cuenta_mst, num_part, num_alterno, nombre) Then
                            End If

                        Else

                            If idioma = "English" Then
                                Call hist_dat_id_m0(New String(13) {cuenta_mst, num_part, codigo, "OPENING HOURS LAST", empresa, nombre_zona & " - (" & particion & ")", num_alterno, nombre, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", estado, notas, Nothing})
                            Else
                                Call hist_dat_id_m0(New String(13) {cuenta_mst, num_part, codigo, "APERTURA PASADA DE HORARIO", empresa, nombre_zona & " - (" & particion & ")", num_alterno, nombre, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", estado, notas, Nothing})
                            End If

                            Call varios_apertura(cuenta_mst, num_part, num_alterno, nombre)

                        End If

                        rs3.Close()

                        If idioma = "English" Then
                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            ' Unlike the user path, the late fallback also passes empresa to the
                            ' notification instead of "2".
                            thread_sms_whats.Start(New String(14) {cuenta_mst, num_alterno, nombre, "OPENING HOURS LAST", empresa, codigo, nombre_zona & " - (" & particion & ")", num_part, particion, "", "", array5(0), array5(1), array5(2), Nothing})
                        Else
                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(New String(14) {cuenta_mst, num_alterno, nombre, "APERTURA PASADA DE HORARIO", empresa, codigo, nombre_zona & " - (" & particion & ")", num_part, particion, "", "", array5(0), array5(1), array5(2), Nothing})
                        End If

                    Else

                        rs3 = New ADODB.Recordset
                        rs3.Open("select * from deshabilita_est where numero = '" & Replace(tipo_cliente & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                        If rs3.EOF Then
                            ' Normal fallback: descrip becomes the label unchanged and nombre_zona
                            ' names the zone.
                            Call temp_dat_id_m0(New String(14) {cuenta_mst, num_alterno, nombre, descrip, empresa, codigo & " - (" & direccion & ")", nombre_zona & " - (" & particion & ")", num_part, tipo_cliente, "O", municipio, estado, notas, "", Nothing})
                            If varios_apertura(cuenta_mst, num_part, num_alterno, nombre) Then
                            End If
                        Else

                            If idioma = "English" Then
                                Call hist_dat_id_m0(New String(13) {cuenta_mst, num_part, codigo, descrip, empresa, nombre_zona & " - (" & particion & ")", num_alterno, nombre, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", estado, notas, Nothing})
                            Else
                                Call hist_dat_id_m0(New String(13) {cuenta_mst, num_part, codigo, descrip, empresa, nombre_zona & " - (" & particion & ")", num_alterno, nombre, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", estado, notas, Nothing})
                            End If

                            Call varios_apertura(cuenta_mst, num_part, num_alterno, nombre)

                        End If

                        ' Closing here leaves rs3 closed before the final notification, so no
                        ' recordset stays open when the label is reached.
                        rs3.Close()

                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        ' As in the user path, the normal case needs no language branch because
                        ' all values come from the inputs.
                        thread_sms_whats.Start(New String(14) {cuenta_mst, num_alterno, nombre, descrip, empresa, codigo, nombre_zona & " - (" & particion & ")", num_part, particion, "", "", array5(0), array5(1), array5(2), Nothing})

                    End If
                Catch ex As Exception
                    Err.Clear()
                    If Not rs3 Is Nothing AndAlso rs3.State > 0 Then rs3.Close()
                    Call errors_log(ex.Message, "Servicio Eventos - Module2.0 - aperturaCID 3" & cuenta_mst & " - " & num_alterno & " num_part: " & num_part & " codigo: " & codigo & " particion:" & nombre & " descrip: " & nombre_zona)
                End Try

            End If

' Reached when the fallback finishes, by the GoTo after a user matched, or by the GoTo from the
' inner Catch once the event was recorded.
aqui_apert_cid:
            ' Closes the users recordset on every normal exit; if it fails, the outer Catch below
            ' handles it.
            rs.Close()

        Catch ex As Exception
            Err.Clear()
            ' rs may be Nothing or never opened if the failure happened during Open; State > 0 is
            ' checked before closing.
            If Not rs Is Nothing Then
                If rs.State > 0 Then
                    ' Any filter on the recordset is reset before it is closed, and the variable
                    ' is then released.
                    rs.Filter = ""
                    rs.Close()
                End If
                rs = Nothing
            End If
            ' The exception is logged and not rethrown, so the caller sees a normal return.
            Call errors_log(ex.Message, "Servicio Eventos - Module2.0 - apertura_CID")
            ' The Windows event log entry carries only the event code.
            eventlog_control.WriteEntry("Module2.0 - apertura_CID " & codigo)
        End Try

    End Sub

End Module
