' Handles a closing event for one account partition, passed in as a 16-slot Object array whose
' fields are read by position. It reads the usuarios rows for the account and partition. When
' alarma has fewer than three characters and verifica_evento accepts the code and procedure, it
' walks those rows until us_zn1_id matches one to the zone value. The matched row's nombre, or
' nombre_usuario from the array when nothing matches, labels the event. The event goes to
' temp_dat_id_m0 when deshabilita_est has no row for the partition, and to hist_dat_id_m0 with an
' automatic-dispatch note otherwise; varios_cierre and a notification thread follow in either
' path.
Partial Module Module2
    Private Sub cierre_CID(ByVal array_cierre_cid_m0 As Object())
        ' The caller must fill the array in exactly this slot order, 0 through 15. Every field
        ' stays an Object, so later comparisons and concatenations are late-bound.
        Dim cuenta_mst = array_cierre_cid_m0(0)
        Dim num_part = array_cierre_cid_m0(1)
        Dim codigo = array_cierre_cid_m0(2)
        Dim deshab_zn = array_cierre_cid_m0(3)
        Dim procedimiento = array_cierre_cid_m0(4)
        Dim fecha = array_cierre_cid_m0(5)
        Dim nombre_usuario = array_cierre_cid_m0(6)
        Dim descrip = array_cierre_cid_m0(7)
        Dim tipo_part = array_cierre_cid_m0(8)
        Dim particion = array_cierre_cid_m0(9)
        Dim user_zona = array_cierre_cid_m0(10)
        Dim zona = array_cierre_cid_m0(11)
        Dim usr = array_cierre_cid_m0(12)
        Dim nick = array_cierre_cid_m0(13)
        Dim alarma = array_cierre_cid_m0(14)
        Dim nombre_zona = array_cierre_cid_m0(15)

        ' rs_main is created up front so the outer Catch can test and close it even when the
        ' failure happened before or during Open.
        Dim rs_main As New ADODB.Recordset
        Dim rs As ADODB.Recordset
        ' Declaring (3) gives four slots, but only slots 0 to 2 are set and later used. They are
        ' blank placeholders copied into both notification arrays.
        Dim array_group_sms(3) As String
        array_group_sms(0) = ""
        array_group_sms(1) = ""
        array_group_sms(2) = ""

        Try

            ' Val turns an empty, "0" or non-numeric deshab_zn into 0. In that case nombre_zona
            ' stands in as the zone value: for example, deshab_zn "" with nombre_zona 5 makes
            ' deshab_zn 5 for the user match and for every " - (zone)" label below.
            If ((Val(deshab_zn) = 0) And (nombre_zona > 0)) Then
                deshab_zn = nombre_zona
            End If

            ' Quotes in the account and partition are doubled before being placed inside the SQL
            ' literals. The recordset is read-only and is closed at fin_cierre or in the outer
            ' Catch.
            rs_main.Open("select * from usuarios where cuenta_mst = '" & Replace(CStr(cuenta_mst), "'", "''") & "' and num_part = '" & Replace(CStr(num_part), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            Try
                ' Len of a Nothing alarma is 0, so a missing alarm text also passes this test.
                ' Three or more characters skip the user search and go straight to the fallback
                ' block.
                If (Len(alarma) < 3) Then
                    If verifica_evento(codigo, procedimiento) Then
                        ' The row pointer only advances on a non-match. A match always leaves the
                        ' loop through GoTo, so the loop cannot spin on the same row.
                        Do While (Not rs_main.EOF)
                            If (us_zn1_id(rs_main.Fields("usr").Value.ToString, deshab_zn)) Then
                                rs = New ADODB.Recordset
                                ' A second recordset checks whether the partition has a row in
                                ' deshabilita_est. An empty result (EOF) selects the
                                ' temp_dat_id_m0 path; any row selects the history path.
                                rs.Open("select * from deshabilita_est where numero = '" & Replace(CStr(particion), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                If (rs.EOF) Then

                                    Try
                                        ' When pasada_cierre returns True, the procedure text is
                                        ' replaced by a fixed language-dependent label. The rest
                                        ' of the 15-slot array is the same as in the plain case,
                                        ' including the literal "C" in slot 9 and Nothing in the
                                        ' last slot.
                                        If (pasada_cierre(cuenta_mst, num_part)) Then
                                            If idioma = "English" Then
                                                temp_dat_id_m0(New String() {cuenta_mst, descrip, tipo_part, "CLOSING TIME PAST", fecha, codigo & " - (" & user_zona & ")", rs_main.Fields("nombre").Value.ToString & " - (" & deshab_zn & ")", num_part, particion, "C", zona, usr, nick, "", Nothing})
                                            Else
                                                temp_dat_id_m0(New String() {cuenta_mst, descrip, tipo_part, "CIERRE PASADO DE HORARIO", fecha, codigo & " - (" & user_zona & ")", rs_main.Fields("nombre").Value.ToString & " - (" & deshab_zn & ")", num_part, particion, "C", zona, usr, nick, "", Nothing})
                                            End If
                                        Else
                                            temp_dat_id_m0(New String() {cuenta_mst, descrip, tipo_part, procedimiento, fecha, codigo & " - (" & user_zona & ")", rs_main.Fields("nombre").Value.ToString & " - (" & deshab_zn & ")", num_part, particion, "C", zona, usr, nick, "", Nothing})
                                        End If
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.0 - Pasada Cierre - Cierre_CID")
                                    End Try

                                    Try
                                        ' varios_cierre has its own Try, so it still runs when
                                        ' recording the event above has failed and been logged.
                                        varios_cierre(cuenta_mst, num_part, descrip, tipo_part)
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.0 - Varios Cierre - Cierre_CID")
                                    End Try

                                Else
                                    ' In the history path, the array is laid out differently from
                                    ' temp_dat_id_m0. It adds the current local time and date, as
                                    ' HH:mm:ss and dd/MM/yyyy, and a fixed automatic-dispatch note
                                    ' in the chosen language.
                                    Try
                                        If (pasada_cierre(cuenta_mst, num_part)) Then
                                            If idioma = "English" Then
                                                hist_dat_id_m0(New String() {cuenta_mst, num_part, codigo & " - (" & user_zona & ")", "CLOSING TIME PAST", fecha, rs_main.Fields("nombre").Value.ToString & " - (" & deshab_zn & ")", descrip, tipo_part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", usr, nick, Nothing})
                                            Else
                                                hist_dat_id_m0(New String() {cuenta_mst, num_part, codigo & " - (" & user_zona & ")", "CIERRE PASADO DE HORARIO", fecha, rs_main.Fields("nombre").Value.ToString & " - (" & deshab_zn & ")", descrip, tipo_part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", usr, nick, Nothing})
                                            End If

                                        Else
                                            If idioma = "English" Then
                                                hist_dat_id_m0(New String() {cuenta_mst, num_part, codigo & " - (" & user_zona & ")", procedimiento, fecha, rs_main.Fields("nombre").Value.ToString & " - (" & deshab_zn & ")", descrip, tipo_part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", usr, nick, Nothing})
                                            Else
                                                hist_dat_id_m0(New String() {cuenta_mst, num_part, codigo & " - (" & user_zona & ")", procedimiento, fecha, rs_main.Fields("nombre").Value.ToString & " - (" & deshab_zn & ")", descrip, tipo_part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", usr, nick, Nothing})
                                            End If
                                        End If

                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.0 - Pasada Cierre - Cierre_CID")
                                    End Try

                                    Try
                                        varios_cierre(cuenta_mst, num_part, descrip, tipo_part)
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.0 - Varios Cierre - Cierre_CID")
                                    End Try

                                End If

                                ' rs is closed before the notification is built. Closing it here
                                ' is the only release of this recordset on the matched path,
                                ' because the GoTo skips the later rs.Close.
                                rs.Close()

                                ' The notification array carries the raw codigo without the
                                ' user-zone suffix, and deshab_zn again in slot 8. Slots 9 and 10
                                ' are empty, slots 11 to 13 hold the blank group fields, and slot
                                ' 14 is Nothing.
                                Dim array_sms_usuario As String() = New String() {cuenta_mst, descrip, tipo_part, procedimiento, fecha, codigo, rs_main.Fields("nombre").Value.ToString & " - (" & deshab_zn & ")", num_part, deshab_zn, "", "", array_group_sms(0), array_group_sms(1), array_group_sms(2), Nothing}

                                ' The shared field thread_sms_whats is overwritten on each call.
                                ' The thread is started and not joined, so this Sub returns
                                ' without waiting for the notification work.
                                thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(array_sms_usuario)
                                ' Jumping past the fallback block ensures that an event already
                                ' recorded for a matched user is not recorded again under
                                ' nombre_usuario.
                                GoTo fin_cierre
                            Else
                                rs_main.MoveNext()
                            End If

                        Loop
                    End If
                End If

            Catch ex As Exception
                ' An exception from the search is logged and swallowed. Control then continues
                ' into the fallback block below rather than ending the Sub.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.0 - codigo_SIA_CI_m0 - " & cuenta_mst & " - " & descrip & " num_part: " & num_part & " codigo: " & codigo & " particion:" & tipo_part & " descrip: " & nombre_usuario)
            End Try

            ' The fallback is reached when alarma is too long, verifica_evento rejects the event,
            ' no usuarios row matches, or the search above threw. It repeats the partition check
            ' with a fresh recordset.
            rs = New ADODB.Recordset
            rs.Open("select * from deshabilita_est where numero = '" & Replace(CStr(particion), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If (rs.EOF) Then

                Try
                    If (pasada_cierre(cuenta_mst, num_part)) Then
                        If idioma = "English" Then
                            ' The fallback labels the event with nombre_usuario from the input
                            ' array, since no matched usuarios row is available here.
                            temp_dat_id_m0(New String() {cuenta_mst, descrip, tipo_part, "CLOSING TIME PAST", fecha, codigo & " - (" & user_zona & ")", nombre_usuario & " - (" & deshab_zn & ")", num_part, particion, "C", zona, usr, nick, "", Nothing})
                        Else
                            temp_dat_id_m0(New String() {cuenta_mst, descrip, tipo_part, "CIERRE PASADO DE HORARIO", fecha, codigo & " - (" & user_zona & ")", nombre_usuario & " - (" & deshab_zn & ")", num_part, particion, "C", zona, usr, nick, "", Nothing})
                        End If

                    Else
                        temp_dat_id_m0(New String() {cuenta_mst, descrip, tipo_part, procedimiento, fecha, codigo & " - (" & user_zona & ")", nombre_usuario & " - (" & deshab_zn & ")", num_part, particion, "C", zona, usr, nick, "", Nothing})
                    End If
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Pasada Cierre - Cierre_CID - " & cuenta_mst & " - " & descrip & " num_part: " & num_part & " codigo: " & codigo & " particion:" & tipo_part & " descrip: " & nombre_usuario)
                End Try

                Try
                    varios_cierre(cuenta_mst, num_part, descrip, tipo_part)
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Varios Cierre - Cierre_CID - " & cuenta_mst & " - " & descrip & " num_part: " & num_part & " codigo: " & codigo & " particion:" & tipo_part & " descrip: " & nombre_usuario)
                End Try

            Else
                Try
                    If (pasada_cierre(cuenta_mst, num_part)) Then
                        If idioma = "English" Then
                            ' Unlike the matched history path, codigo is passed here without the "
                            ' - (user_zona)" suffix.
                            hist_dat_id_m0(New String() {cuenta_mst, num_part, codigo, "CLOSING TIME PAST", fecha, nombre_usuario & " - (" & deshab_zn & ")", descrip, tipo_part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", usr, nick, Nothing})
                        Else
                            hist_dat_id_m0(New String() {cuenta_mst, num_part, codigo, "CIERRE PASADO DE HORARIO", fecha, nombre_usuario & " - (" & deshab_zn & ")", descrip, tipo_part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", usr, nick, Nothing})
                        End If

                    Else
                        If idioma = "English" Then
                            hist_dat_id_m0(New String() {cuenta_mst, num_part, codigo, procedimiento, fecha, nombre_usuario & " - (" & deshab_zn & ")", descrip, tipo_part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", usr, nick, Nothing})
                        Else
                            hist_dat_id_m0(New String() {cuenta_mst, num_part, codigo, procedimiento, fecha, nombre_usuario & " - (" & deshab_zn & ")", descrip, tipo_part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", usr, nick, Nothing})
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Pasada Cierre - Cierre_CID - " & cuenta_mst & " - " & descrip & " num_part: " & num_part & " codigo: " & codigo & " particion:" & tipo_part & " descrip: " & nombre_usuario)
                End Try

                Try
                    varios_cierre(cuenta_mst, num_part, descrip, tipo_part)
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Varios Cierre - Cierre_CID - " & cuenta_mst & " - " & descrip & " num_part: " & num_part & " codigo: " & codigo & " particion:" & tipo_part & " descrip: " & nombre_usuario)
                End Try

            End If

            rs.Close()
            ' This array is built the same way as the matched-user notification, except that slot
            ' 6 uses nombre_usuario.
            Dim array_sms As String() = New String() {cuenta_mst, descrip, tipo_part, procedimiento, fecha, codigo, nombre_usuario & " - (" & deshab_zn & ")", num_part, deshab_zn, "", "", array_group_sms(0), array_group_sms(1), array_group_sms(2), Nothing}

            ' As on the matched path, the notification runs on its own thread, and the field keeps
            ' only the most recent thread started.
            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(array_sms)

fin_cierre:
            ' Both the matched path, through the label, and the fallback path end here, so rs_main
            ' is closed once on normal completion.
            rs_main.Close()

        Catch ex As Exception
            Err.Clear()

            ' State greater than 0 means the recordset is still open. Its Filter is cleared and it
            ' is closed before the reference is dropped, and Close is skipped if Open never
            ' succeeded.
            If (rs_main IsNot Nothing) Then
                If (rs_main.State > 0) Then
                    rs_main.Filter = ""
                    rs_main.Close()
                End If
                rs_main = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.0 -  Cierre_CID - " & cuenta_mst & " - " & descrip & " num_part: " & num_part & " codigo: " & codigo & " particion:" & tipo_part & " descrip: " & nombre_usuario)
            ' Besides the text log, a short entry with the event code goes to the event log
            ' through eventlog_control, for failures outside the inner handlers.
            eventlog_control.WriteEntry("Module2.0 - Cierre_CID " & codigo)
        End Try

    End Sub
End Module
