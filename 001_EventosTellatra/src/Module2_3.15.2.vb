' Processes a closing event for one account partition. It settles the zone, looks up the
' partition's users, and records the event in one of two ways: as a pending event through
' temp_dat_id_m3, or straight into history through hist_dat_id when the station number is listed
' in deshabilita_est. If the SIA code is shorter than three characters and verifica_evento accepts
' the code and date, the first user that us_zn1_id matches to the zone supplies the name shown
' with the event. Otherwise the incoming description is used. Either way, pasada_cierre and
' varios_cierre run, and a thread stored in the shared thread_sms_whats field runs
' verifica_group_sms_mail_notify with a 15-slot array.
Partial Module Module2_3
    ''' <summary>
    ''' Reads a 16-slot array by position. Slots 0 to 15 are account, partition number, event code,
    ''' zone, date, time, description, detail, area, station number, area description, area code,
    ''' rs_area, extra info, SIA code and partition. A shorter array throws before the outer Try and
    ''' reaches no handler here.
    ''' </summary>
    Private Sub cierre_CID(ByVal array_cierre_cid_m3 As Object())
        Dim cuenta As Object = array_cierre_cid_m3(0)
        Dim num_part As Object = array_cierre_cid_m3(1)
        Dim codigo As Object = array_cierre_cid_m3(2)
        Dim zona As Object = array_cierre_cid_m3(3)
        Dim datee As Object = array_cierre_cid_m3(4)
        Dim hora As Object = array_cierre_cid_m3(5)
        Dim descrip As Object = array_cierre_cid_m3(6)
        Dim detalle As Object = array_cierre_cid_m3(7)
        Dim area As Object = array_cierre_cid_m3(8)
        Dim est_num As Object = array_cierre_cid_m3(9)
        Dim desc_area As Object = array_cierre_cid_m3(10)
        Dim cod_area As Object = array_cierre_cid_m3(11)
        Dim rs_area As Object = array_cierre_cid_m3(12)
        Dim info_extra As Object = array_cierre_cid_m3(13)
        Dim codigosia As Object = array_cierre_cid_m3(14)
        Dim particion As Object = array_cierre_cid_m3(15)
        ' dato holds the partition's users and stays open until fin_cierre. dato2 is reopened for
        ' each deshabilita_est lookup and closed after that lookup's branch finishes.
        Dim dato As New ADODB.Recordset
        Dim dato2 As ADODB.Recordset
        ' Four slots are allocated, but only the first three are filled. They feed slots 11 to 13
        ' of the notification arrays built below.
        Dim arr_whats(3) As String
        arr_whats(0) = ""
        arr_whats(1) = ""
        arr_whats(2) = ""

        Try
            ' A missing zone takes the partition value instead. For example, zona "000" gives Val
            ' 0, so with particion 2 the zone becomes 2. It then appears in every " - (zone)"
            ' suffix and in notification slot 8.
            If Val(zona) = 0 And particion > 0 Then
                zona = particion
            End If

            ' Single quotes are doubled so the values stay inside the SQL literals.
            dato.Open("select * from usuarios where cuenta_mst = '" & Replace(CStr(cuenta), "'", "''") & "' and num_part = '" & Replace(CStr(num_part), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' An exception anywhere in this inner block is logged, and control then falls through
            ' to the description-based path below. A partial failure can therefore still record
            ' the event once by that path.
            Try
                ' Only codes of up to two characters try the per-user path. Longer codes go
                ' straight to the description-based path below.
                If Len(codigosia) < 3 Then

                    If verifica_evento(codigo, datee) Then

                        ' The loop stops at the first user whose usr value passes us_zn1_id for
                        ' the zone. The GoTo further down leaves it, so later users are never
                        ' checked.
                        Do While Not dato.EOF

                            If us_zn1_id(dato.Fields("usr").Value.ToString(), zona) Then

                                dato2 = New ADODB.Recordset
                                ' No matching row (EOF) sends the event to the pending list. A
                                ' matching row sends it straight to history with the
                                ' automatic-dispatch text.
                                dato2.Open("select * from deshabilita_est where numero = '" & Replace(CStr(est_num), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                If dato2.EOF Then
                                    Try
                                        ' When pasada_cierre is true, a past-closing-time label in
                                        ' the configured language replaces the date slot.
                                        ' Otherwise the event's own date is kept. The "C" in slot
                                        ' 9 and the trailing Nothing are passed the same way on
                                        ' every temp_dat_id_m3 call.
                                        If pasada_cierre(cuenta, num_part) Then
                                            If idioma = "English" Then
                                                temp_dat_id_m3(New String() {cuenta, detalle, area, "CLOSING TIME PAST", hora, codigo & " - (" & desc_area & ")", dato.Fields("nombre").Value.ToString() + " - (" & zona & ")", num_part, est_num, "C", cod_area, rs_area, info_extra, "", Nothing})
                                            Else
                                                temp_dat_id_m3(New String() {cuenta, detalle, area, "CIERRE PASADO DE HORARIO", hora, codigo & " - (" & desc_area & ")", dato.Fields("nombre").Value.ToString() + " - (" & zona & ")", num_part, est_num, "C", cod_area, rs_area, info_extra, "", Nothing})
                                            End If
                                        Else
                                            temp_dat_id_m3(New String() {cuenta, detalle, area, datee, hora, codigo & " - (" & desc_area & ")", dato.Fields("nombre").Value.ToString() + " - (" & zona & ")", num_part, est_num, "C", cod_area, rs_area, info_extra, "", Nothing})
                                        End If
                                    Catch ex As Exception
                                        ' Each call has its own handler, so a failure here is
                                        ' logged and varios_cierre still runs.
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.3 - Pasada Cierre - Cierre_CID")
                                    End Try

                                    Try
                                        ' varios_cierre runs after the event is stored, with
                                        ' account, partition, detail and area, whichever branch
                                        ' was taken.
                                        varios_cierre(cuenta, num_part, detalle, area)
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.3 - Varios Cierre - Cierre_CID")
                                    End Try

                                Else

                                    ' This branch writes to history with the current local time
                                    ' and date as HH:mm:ss and dd/MM/yyyy. The dispatch note
                                    ' follows idioma: "English" gives the English text and any
                                    ' other value gives Spanish.
                                    Try
                                        If pasada_cierre(cuenta, num_part) Then
                                            If idioma = "English" Then
                                                hist_dat_id(New String() {cuenta, num_part, codigo, "CLOSING TIME PAST", hora, dato.Fields("nombre").Value.ToString() + " - (" & zona & ")", detalle, area, Format(Now().ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now().ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", rs_area, info_extra, Nothing})
                                            Else
                                                hist_dat_id(New String() {cuenta, num_part, codigo, "CIERRE PASADO DE HORARIO", hora, dato.Fields("nombre").Value.ToString() + " - (" & zona & ")", detalle, area, Format(Now().ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now().ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", rs_area, info_extra, Nothing})
                                            End If
                                        Else
                                            If idioma = "English" Then
                                                hist_dat_id(New String() {cuenta, num_part, codigo, datee, hora, dato.Fields("nombre").Value.ToString() + " - (" & zona & ")", detalle, area, Format(Now().ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now().ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", rs_area, info_extra, Nothing})
                                            Else
                                                hist_dat_id(New String() {cuenta, num_part, codigo, datee, hora, dato.Fields("nombre").Value.ToString() + " - (" & zona & ")", detalle, area, Format(Now().ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now().ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", rs_area, info_extra, Nothing})
                                            End If
                                        End If
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.3 - Pasada Cierre - Cierre_CID")
                                    End Try


                                    Try
                                        varios_cierre(cuenta, num_part, detalle, area)
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.3 - Varios Cierre - Cierre_CID")
                                    End Try

                                End If

                                ' dato2 is closed only after both branches finish. An exception
                                ' before this point reaches the inner handler and leaves this
                                ' recordset unclosed.
                                dato2.Close()
                                ' Declaring (14) gives 15 slots. Slot 14 is never set and stays
                                ' Nothing, and slots 9 and 10 are blank. Slot 5 holds the bare
                                ' event code, and slot 6 holds the user's name with the zone.
                                Dim arr_cierre_cid(14) As String
                                arr_cierre_cid(0) = cuenta
                                arr_cierre_cid(1) = detalle
                                arr_cierre_cid(2) = area
                                arr_cierre_cid(3) = datee
                                arr_cierre_cid(4) = hora
                                arr_cierre_cid(5) = codigo
                                arr_cierre_cid(6) = dato.Fields("nombre").Value.ToString() + " - (" & zona & ")"
                                arr_cierre_cid(7) = num_part
                                arr_cierre_cid(8) = zona
                                arr_cierre_cid(9) = ""
                                arr_cierre_cid(10) = ""
                                arr_cierre_cid(11) = arr_whats(0)
                                arr_cierre_cid(12) = arr_whats(1)
                                arr_cierre_cid(13) = arr_whats(2)
                                ' thread_sms_whats is a shared field overwritten on every call. It
                                ' only ever points at the latest notification thread, and this
                                ' method never waits for it.
                                thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(arr_cierre_cid)
                                ' Jumping to fin_cierre skips the description-based path, so a
                                ' matched user produces exactly one record and one notification.
                                GoTo fin_cierre

                            End If

                            dato.MoveNext()

                        Loop

                    End If

                End If

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.3 - codigo_SIA_CI_m3 - " & cuenta & " - " & detalle & " num_part: " & num_part & " codigo: " & codigo & " particion:" & area & " descrip: " & descrip)
            End Try

            ' This path is reached when the SIA code is three or more characters, verifica_evento
            ' rejects the event, no user matches the zone, or the inner block failed. It repeats
            ' the per-user logic but labels the event with the incoming description instead of a
            ' user name.
            dato2 = New ADODB.Recordset
            dato2.Open("select * from deshabilita_est where numero = '" & Replace(CStr(est_num), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If dato2.EOF Then
                Try
                    If pasada_cierre(cuenta, num_part) Then
                        If idioma = "English" Then
                            ' The date slot follows the same pasada_cierre rule as the per-user
                            ' path, with the description and zone in slot 6.
                            temp_dat_id_m3(New String() {cuenta, detalle, area, "CLOSING TIME PAST", hora, codigo & " - (" & desc_area & ")", descrip & " - (" & zona & ")", num_part, est_num, "C", cod_area, rs_area, info_extra, "", Nothing})
                        Else
                            temp_dat_id_m3(New String() {cuenta, detalle, area, "CIERRE PASADO DE HORARIO", hora, codigo & " - (" & desc_area & ")", descrip & " - (" & zona & ")", num_part, est_num, "C", cod_area, rs_area, info_extra, "", Nothing})
                        End If
                    Else
                        temp_dat_id_m3(New String() {cuenta, detalle, area, datee, hora, codigo & " - (" & desc_area & ")", descrip & " - (" & zona & ")", num_part, est_num, "C", cod_area, rs_area, info_extra, "", Nothing})
                    End If
                Catch ex As Exception
                    Err.Clear()
                    ' These log messages add account, detail, partition number, code, area and
                    ' description, so a failure can be traced to one event.
                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Pasada Cierre - Cierre_CID - " & cuenta & " - " & detalle & " num_part: " & num_part & " codigo: " & codigo & " particion:" & area & " descrip: " & descrip)
                End Try

                Try
                    varios_cierre(cuenta, num_part, detalle, area)
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Varios Cierre - Cierre_CID - " & cuenta & " - " & detalle & " num_part: " & num_part & " codigo: " & codigo & " particion:" & area & " descrip: " & descrip)
                End Try

            Else
                Try
                    If pasada_cierre(cuenta, num_part) Then
                        If idioma = "English" Then
                            ' A listed station here also goes straight to history, with the
                            ' current local time and the language-dependent automatic-dispatch
                            ' note.
                            hist_dat_id(New String() {cuenta, num_part, codigo, "CLOSING TIME PAST", hora, descrip & " - (" & zona & ")", detalle, area, Format(Now().ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now().ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", rs_area, info_extra, Nothing})
                        Else
                            hist_dat_id(New String() {cuenta, num_part, codigo, "CIERRE PASADO DE HORARIO", hora, descrip & " - (" & zona & ")", detalle, area, Format(Now().ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now().ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", rs_area, info_extra, Nothing})
                        End If
                    Else
                        If idioma = "English" Then
                            hist_dat_id(New String() {cuenta, num_part, codigo, datee, hora, descrip & " - (" & zona & ")", detalle, area, Format(Now().ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now().ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", rs_area, info_extra, Nothing})
                        Else
                            hist_dat_id(New String() {cuenta, num_part, codigo, datee, hora, descrip & " - (" & zona & ")", detalle, area, Format(Now().ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now().ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", rs_area, info_extra, Nothing})
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Pasada Cierre - Cierre_CID - " & cuenta & " - " & detalle & " num_part: " & num_part & " codigo: " & codigo & " particion:" & area & " descrip: " & descrip)
                End Try

                Try
                    ' varios_cierre runs even if writing the event failed above, because each step
                    ' is caught separately.
                    varios_cierre(cuenta, num_part, detalle, area)
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Varios Cierre - Cierre_CID - " & cuenta & " - " & detalle & " num_part: " & num_part & " codigo: " & codigo & " particion:" & area & " descrip: " & descrip)
                End Try

            End If

            dato2.Close()
            ' This is the same 15-slot layout as the per-user notification, except that slot 6
            ' carries the description instead of a user name.
            Dim arr_cierre_cid_diez(14) As String
            arr_cierre_cid_diez(0) = cuenta
            arr_cierre_cid_diez(1) = detalle
            arr_cierre_cid_diez(2) = area
            arr_cierre_cid_diez(3) = datee
            arr_cierre_cid_diez(4) = hora
            arr_cierre_cid_diez(5) = codigo
            arr_cierre_cid_diez(6) = descrip & " - (" & zona & ")"
            arr_cierre_cid_diez(7) = num_part
            arr_cierre_cid_diez(8) = zona
            arr_cierre_cid_diez(9) = ""
            arr_cierre_cid_diez(10) = ""
            arr_cierre_cid_diez(11) = arr_whats(0)
            arr_cierre_cid_diez(12) = arr_whats(1)
            arr_cierre_cid_diez(13) = arr_whats(2)
            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(arr_cierre_cid_diez)
' Both paths converge here, and only dato remains open to be closed.
fin_cierre:
            dato.Close()

        Catch ex As Exception
            ' The outer handler catches failures in opening recordsets, including the users query
            ' and either deshabilita_est lookup outside the inner block.
            Err.Clear()
            ' The users recordset is closed only if it was actually opened (State above zero). Its
            ' filter is cleared first, and the reference is released afterwards.
            If dato IsNot Nothing Then
                If dato.State > 0 Then
                    dato.Filter = ""
                    dato.Close()
                End If
                dato = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.3 -  Cierre_CID - " & cuenta & " - " & detalle & " num_part: " & num_part & " codigo: " & codigo & " particion:" & area & " descrip: " & descrip)
            ' Besides errors_log, an entry with the event code goes to the service's event log, so
            ' outer failures are visible there as well.
            eventlog_control.WriteEntry("Module2.3 - Cierre_CID " & codigo)
        End Try

    End Sub

End Module
