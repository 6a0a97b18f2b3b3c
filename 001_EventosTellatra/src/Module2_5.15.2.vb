' Handles a closing event for one account and partition. It reads the partition's users from
' usuarios, and if one of them matches the event's user reference it labels the event with that
' user's name; otherwise it falls back to the supplied user description. Whether the event number
' has a row in deshabilita_est decides where the event goes: to temp_dat_id_m5 as a 15-element
' record, or to hist_dat_id as a historic record stamped with the current local time and an
' automatic-dispatch note. After that, varios_cierre runs and a background thread is started on
' verifica_group_sms_mail_notify. When pasada_cierre returns true, the description is replaced by
' a fixed "closing time past" text in the language held by the shared idioma setting.
Partial Module Module2_5
    ''' <summary>
    ''' The argument is positional, and indices 0 to 15 are unpacked below in a fixed order. Callers
    ''' must build it in exactly that layout. The unpacking runs before the Try, so an array with
    ''' fewer than 16 elements throws out of this method to the caller instead of being logged. All
    ''' values stay typed as Object, so the comparisons and concatenations below are late-bound and
    ''' rely on implicit conversions.
    ''' </summary>
    Private Sub cierre_CID(ByVal array_cierre_cid_m5 As Object())
        Dim num_cta As Object = array_cierre_cid_m5(0)
        Dim num_part As Object = array_cierre_cid_m5(1)
        Dim codigo As Object = array_cierre_cid_m5(2)
        Dim usr_zn1_m5 As Object = array_cierre_cid_m5(3)
        Dim descrip_evento As Object = array_cierre_cid_m5(4)
        Dim particion As Object = array_cierre_cid_m5(5)
        Dim descrip_usr As Object = array_cierre_cid_m5(6)
        Dim modo_armado_m5 As Object = array_cierre_cid_m5(7)
        Dim zona_m5 As Object = array_cierre_cid_m5(8)
        Dim num_idsia As Object = array_cierre_cid_m5(9)
        Dim cid_evento_temp As Object = array_cierre_cid_m5(10)
        Dim cid_evento As Object = array_cierre_cid_m5(11)
        Dim msm_imagen As Object = array_cierre_cid_m5(12)
        Dim msm_imagen_ld As Object = array_cierre_cid_m5(13)
        Dim msm1_imagen As Object = array_cierre_cid_m5(14)
        ' usr_m5_si is used only as a substitute user reference, when usr_zn1_m5 is empty or
        ' non-numeric.
        Dim usr_m5_si As Object = array_cierre_cid_m5(15)
        Dim rs5 As New ADODB.Recordset
        Dim rs10 As ADODB.Recordset
        ' The array has four slots, but only indices 0 to 2 are set. They are passed as empty
        ' strings into positions 11 to 13 of the notification arrays.
        Dim msm_vb(3) As String
        msm_vb(0) = ""
        msm_vb(1) = ""
        msm_vb(2) = ""

        Try
            ' Val returns 0 for an empty or non-numeric value. For example, usr_zn1_m5 = "" and
            ' usr_m5_si = 7 makes every later label and notification use 7 as the user reference.
            ' Because this is And rather than AndAlso, both comparisons are always evaluated.
            If Val(usr_zn1_m5) = 0 And usr_m5_si > 0 Then
                usr_zn1_m5 = usr_m5_si
            End If

            ' Single quotes in the account and partition are doubled so they stay inside the SQL
            ' string literals; O'B becomes O''B. This recordset stays open for the whole method
            ' and is closed only at fin_cierre or in the outer Catch.
            rs5.Open("select * from usuarios where cuenta_mst = '" & Replace(CStr(num_cta), "'", "''") & "' and num_part = '" & Replace(CStr(num_part), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            Try
                ' The user search runs only when msm1_imagen has fewer than three characters and
                ' verifica_evento accepts the code and description. AndAlso skips verifica_evento
                ' when the length test fails. If either test fails, control drops to the fallback
                ' section, which labels the event with descrip_usr.
                If Len(msm1_imagen) < 3 AndAlso verifica_evento(codigo, descrip_evento) Then
                    ' Rows are scanned in recordset order, and only the first user accepted by
                    ' us_zn1_id is used. The GoTo at the end of that branch leaves the loop.
                    While rs5.EOF = False
                        If us_zn1_id(rs5.Fields("usr").Value.ToString(), usr_zn1_m5) Then
                            rs10 = New ADODB.Recordset
                            ' This lookup depends only on num_idsia, not on the current user. An
                            ' empty result selects the temp_dat_id_m5 path, and any row selects
                            ' the historic path.
                            rs10.Open("select * from deshabilita_est where numero = '" & Replace(CStr(num_idsia), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                            If rs10.EOF Then
                                Try
                                    ' pasada_cierre changes only the description text. Every other
                                    ' field of the record is the same in both branches.
                                    If pasada_cierre(num_cta, num_part) Then

                                        If idioma = "English" Then
                                            ' Index 5 joins the code with cid_evento_temp; codigo
                                            ' "CL" and cid_evento_temp "401" give "CL - (401)".
                                            ' Index 6 is the matched user's nombre followed by the
                                            ' reference in parentheses. Index 14 stays Nothing.
                                            temp_dat_id_m5(New String(14) {num_cta, modo_armado_m5, zona_m5, "CLOSING TIME PAST", particion, codigo & " - (" & cid_evento_temp & ")", rs5.Fields("nombre").Value.ToString() & " - (" & usr_zn1_m5 & ")", num_part, num_idsia, "C", cid_evento, msm_imagen, msm_imagen_ld, "", Nothing})
                                        Else
                                            temp_dat_id_m5(New String(14) {num_cta, modo_armado_m5, zona_m5, "CIERRE PASADO DE HORARIO", particion, codigo & " - (" & cid_evento_temp & ")", rs5.Fields("nombre").Value.ToString() & " - (" & usr_zn1_m5 & ")", num_part, num_idsia, "C", cid_evento, msm_imagen, msm_imagen_ld, "", Nothing})
                                        End If
                                    Else
                                        temp_dat_id_m5(New String(14) {num_cta, modo_armado_m5, zona_m5, descrip_evento, particion, codigo & " - (" & cid_evento_temp & ")", rs5.Fields("nombre").Value.ToString() & " - (" & usr_zn1_m5 & ")", num_part, num_idsia, "C", cid_evento, msm_imagen, msm_imagen_ld, "", Nothing})
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' Only this step is abandoned on failure. varios_cierre and
                                    ' the notification below still run.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - Pasada Cierre - Cierre_CID")
                                End Try

                                Try
                                    ' varios_cierre runs whichever record was produced. It has its
                                    ' own Try, so a failure here does not skip the notification
                                    ' thread.
                                    varios_cierre(num_cta, num_part, modo_armado_m5, zona_m5)
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - Varios Cierre - Cierre_CID")
                                End Try
                            Else

                                Try
                                    If pasada_cierre(num_cta, num_part) Then

                                        If idioma = "English" Then
                                            ' The historic array has 14 slots. Index 13 is never
                                            ' assigned and stays Nothing when passed to
                                            ' hist_dat_id.
                                            Dim array_historico(13) As String
                                            array_historico(0) = num_cta
                                            array_historico(1) = num_part
                                            array_historico(2) = codigo
                                            array_historico(3) = "CLOSING TIME PAST"
                                            array_historico(4) = particion
                                            array_historico(5) = rs5.Fields("nombre").Value.ToString() & " - (" & usr_zn1_m5 & ")"
                                            array_historico(6) = modo_armado_m5
                                            array_historico(7) = zona_m5
                                            ' Converting to UTC and back yields the local time
                                            ' again. Time and date are formatted separately, as
                                            ' 24-hour HH:mm:ss and dd/MM/yyyy.
                                            array_historico(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                            array_historico(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                            array_historico(10) = "Automatic Dispatch System - No Procedure Selected Event"
                                            array_historico(11) = msm_imagen
                                            array_historico(12) = msm_imagen_ld

                                            hist_dat_id(array_historico)
                                        Else
                                            Dim array_historico(13) As String
                                            array_historico(0) = num_cta
                                            array_historico(1) = num_part
                                            array_historico(2) = codigo
                                            array_historico(3) = "CIERRE PASADO DE HORARIO"
                                            array_historico(4) = particion
                                            array_historico(5) = rs5.Fields("nombre").Value.ToString() & " - (" & usr_zn1_m5 & ")"
                                            array_historico(6) = modo_armado_m5
                                            array_historico(7) = zona_m5
                                            array_historico(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                            array_historico(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                            array_historico(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado"
                                            array_historico(11) = msm_imagen
                                            array_historico(12) = msm_imagen_ld

                                            hist_dat_id(array_historico)
                                        End If
                                    ElseIf idioma = "English" Then
                                        Dim array_historico(13) As String
                                        array_historico(0) = num_cta
                                        array_historico(1) = num_part
                                        array_historico(2) = codigo
                                        array_historico(3) = descrip_evento
                                        array_historico(4) = particion
                                        array_historico(5) = rs5.Fields("nombre").Value.ToString() & " - (" & usr_zn1_m5 & ")"
                                        array_historico(6) = modo_armado_m5
                                        array_historico(7) = zona_m5
                                        array_historico(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                        array_historico(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                        array_historico(10) = "Automatic Dispatch System - No Procedure Selected Event"
                                        array_historico(11) = msm_imagen
                                        array_historico(12) = msm_imagen_ld

                                        hist_dat_id(array_historico)
                                    Else
                                        Dim array_historico(13) As String
                                        array_historico(0) = num_cta
                                        array_historico(1) = num_part
                                        array_historico(2) = codigo
                                        array_historico(3) = descrip_evento
                                        array_historico(4) = particion
                                        array_historico(5) = rs5.Fields("nombre").Value.ToString() & " - (" & usr_zn1_m5 & ")"
                                        array_historico(6) = modo_armado_m5
                                        array_historico(7) = zona_m5
                                        array_historico(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                        array_historico(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                        array_historico(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado"
                                        array_historico(11) = msm_imagen
                                        array_historico(12) = msm_imagen_ld

                                        hist_dat_id(array_historico)
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - Pasada Cierre - Cierre_CID")
                                End Try

                                Try
                                    varios_cierre(num_cta, num_part, modo_armado_m5, zona_m5)
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - Varios Cierre - Cierre_CID")
                                End Try
                            End If

                            ' rs10 is closed here on the matched-user path. The fallback section
                            ' creates a new Recordset for the same variable.
                            rs10.Close()

                            'Crear Evento en Grupos Sms, Mail, Notificacion
                            Dim array_notify_usr As String() = New String(14) {num_cta, modo_armado_m5, zona_m5, descrip_evento, particion, codigo, rs5.Fields("nombre").Value.ToString() & " - (" & usr_zn1_m5 & ")", num_part, usr_zn1_m5, "", "", msm_vb(0), msm_vb(1), msm_vb(2), Nothing}
                            ' Unlike the stored record, the notification array carries codigo
                            ' alone at index 5, without cid_evento_temp, and repeats the user
                            ' reference at index 8. thread_sms_whats is a module-level field that
                            ' is overwritten on every call. The thread receives the array as its
                            ' start parameter and is not waited on.
                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(array_notify_usr)
                            ' Skips the fallback section, so a matched user produces a single
                            ' record and a single notification. An exception thrown earlier in
                            ' this branch, before this jump, is caught by the handler below, and
                            ' execution then continues into the fallback section.
                            GoTo fin_cierre
                        End If
                        ' Reached only for rows that us_zn1_id rejects. Reaching EOF without a
                        ' match falls through to the fallback section.
                        rs5.MoveNext()
                    End While

                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - codigo_SIA_CI_m5 - " & num_cta & " - " & modo_armado_m5 & " num_part: " & num_part & " codigo: " & codigo & " particion:" & zona_m5 & " descrip: " & descrip_usr)
            End Try

            ' This is the fallback path. It is reached when the user search is skipped, finds no
            ' matching user, or fails. It repeats the deshabilita_est decision, but uses
            ' descrip_usr as the user label instead of a name from usuarios.
            rs10 = New ADODB.Recordset
            rs10.Open("select * from deshabilita_est where numero = '" & Replace(CStr(num_idsia), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If rs10.EOF Then
                Try
                    ' As in the matched-user path, a true result only swaps the description for
                    ' the fixed language-specific text.
                    If pasada_cierre(num_cta, num_part) Then

                        If idioma = "English" Then
                            temp_dat_id_m5(New String(14) {num_cta, modo_armado_m5, zona_m5, "CLOSING TIME PAST", particion, codigo & " - (" & cid_evento_temp & ")", descrip_usr & " - (" & usr_zn1_m5 & ")", num_part, num_idsia, "C", cid_evento, msm_imagen, msm_imagen_ld, "", Nothing})

                        Else
                            temp_dat_id_m5(New String(14) {num_cta, modo_armado_m5, zona_m5, "CIERRE PASADO DE HORARIO", particion, codigo & " - (" & cid_evento_temp & ")", descrip_usr & " - (" & usr_zn1_m5 & ")", num_part, num_idsia, "C", cid_evento, msm_imagen, msm_imagen_ld, "", Nothing})
                        End If

                    Else

                        ' Same 15-element layout as the matched-user record, except that index 6
                        ' uses descrip_usr.
                        temp_dat_id_m5(New String(14) {num_cta, modo_armado_m5, zona_m5, descrip_evento, particion, codigo & " - (" & cid_evento_temp & ")", descrip_usr & " - (" & usr_zn1_m5 & ")", num_part, num_idsia, "C", cid_evento, msm_imagen, msm_imagen_ld, "", Nothing})
                    End If
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - Pasada Cierre - Cierre_CID - " & num_cta & " - " & modo_armado_m5 & " num_part: " & num_part & " codigo: " & codigo & " particion:" & zona_m5 & " descrip: " & descrip_usr)
                End Try

                Try
                    ' Runs after either record type, so account-level closing work happens even
                    ' when no user matched.
                    varios_cierre(num_cta, num_part, modo_armado_m5, zona_m5)
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - Varios Cierre - Cierre_CID - " & num_cta & " - " & modo_armado_m5 & " num_part: " & num_part & " codigo: " & codigo & " particion:" & zona_m5 & " descrip: " & descrip_usr)
                End Try
            Else

                Try
                    If pasada_cierre(num_cta, num_part) Then

                        If idioma = "English" Then
                            Dim array_historico(13) As String
                            array_historico(0) = num_cta
                            array_historico(1) = num_part
                            array_historico(2) = codigo
                            array_historico(3) = "CLOSING TIME PAST"
                            array_historico(4) = particion
                            ' The user label here is descrip_usr plus the reference, so "Front
                            ' door" with reference 3 becomes "Front door - (3)".
                            array_historico(5) = descrip_usr & " - (" & usr_zn1_m5 & ")"
                            array_historico(6) = modo_armado_m5
                            array_historico(7) = zona_m5
                            array_historico(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                            array_historico(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                            array_historico(10) = "Automatic Dispatch System - No Procedure Selected Event"
                            array_historico(11) = msm_imagen
                            array_historico(12) = msm_imagen_ld

                            hist_dat_id(array_historico)

                        Else
                            Dim array_historico(13) As String
                            array_historico(0) = num_cta
                            array_historico(1) = num_part
                            array_historico(2) = codigo
                            array_historico(3) = "CIERRE PASADO DE HORARIO"
                            array_historico(4) = particion
                            array_historico(5) = descrip_usr & " - (" & usr_zn1_m5 & ")"
                            array_historico(6) = modo_armado_m5
                            array_historico(7) = zona_m5
                            array_historico(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                            array_historico(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                            array_historico(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado"
                            array_historico(11) = msm_imagen
                            array_historico(12) = msm_imagen_ld

                            hist_dat_id(array_historico)
                        End If
                    ElseIf idioma = "English" Then
                        Dim array_historico(13) As String
                        array_historico(0) = num_cta
                        array_historico(1) = num_part
                        array_historico(2) = codigo
                        array_historico(3) = descrip_evento
                        array_historico(4) = particion
                        array_historico(5) = descrip_usr & " - (" & usr_zn1_m5 & ")"
                        array_historico(6) = modo_armado_m5
                        array_historico(7) = zona_m5
                        array_historico(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                        array_historico(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                        array_historico(10) = "Automatic Dispatch System - No Procedure Selected Event"
                        array_historico(11) = msm_imagen
                        array_historico(12) = msm_imagen_ld

                        hist_dat_id(array_historico)
                    Else
                        Dim array_historico(13) As String
                        array_historico(0) = num_cta
                        array_historico(1) = num_part
                        array_historico(2) = codigo
                        array_historico(3) = descrip_evento
                        array_historico(4) = particion
                        array_historico(5) = descrip_usr & " - (" & usr_zn1_m5 & ")"
                        array_historico(6) = modo_armado_m5
                        array_historico(7) = zona_m5
                        array_historico(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                        array_historico(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                        array_historico(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado"
                        array_historico(11) = msm_imagen
                        array_historico(12) = msm_imagen_ld

                        hist_dat_id(array_historico)
                    End If
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - Pasada Cierre - Cierre_CID - " & num_cta & " - " & modo_armado_m5 & " num_part: " & num_part & " codigo: " & codigo & " particion:" & zona_m5 & " descrip: " & descrip_usr)
                End Try

                Try
                    varios_cierre(num_cta, num_part, modo_armado_m5, zona_m5)
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - Varios Cierre - Cierre_CID - " & num_cta & " - " & modo_armado_m5 & " num_part: " & num_part & " codigo: " & codigo & " particion:" & zona_m5 & " descrip: " & descrip_usr)
                End Try
            End If

            ' Closing here leaves rs10 closed before the fallback notification is sent.
            rs10.Close()

            'Crear Evento en Grupos Sms, Mail, Notificacion
            Dim array_notify As String() = New String(14) {num_cta, modo_armado_m5, zona_m5, descrip_evento, particion, codigo, descrip_usr & " - (" & usr_zn1_m5 & ")", num_part, usr_zn1_m5, "", "", msm_vb(0), msm_vb(1), msm_vb(2), Nothing}
            ' Starts the same notification routine as the matched-user path, again reassigning the
            ' shared thread field and not waiting for it.
            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(array_notify)

' Both paths meet at this label, and this is the only normal exit where rs5 is closed.
fin_cierre:
            rs5.Close()

        Catch ex As Exception
            ' Err.Clear resets the legacy Err object. rs5 is closed only if its State shows it
            ' still open, and its Filter is reset first. rs5 is then released by setting it to
            ' Nothing.
            Err.Clear()
            If rs5 IsNot Nothing Then
                If rs5.State > 0 Then
                    rs5.Filter = ""
                    rs5.Close()
                End If
                rs5 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - " & " Cierre_CID - " & num_cta & " - " & modo_armado_m5 & " num_part: " & num_part & " codigo: " & codigo & " particion:" & zona_m5 & " descrip: " & descrip_usr)
            ' Besides the detailed errors_log entry, a short message containing only the event
            ' code is written to eventlog_control.
            eventlog_control.WriteEntry("Module2.5 - Cierre_CID " & codigo)
        End Try
    End Sub
End Module
