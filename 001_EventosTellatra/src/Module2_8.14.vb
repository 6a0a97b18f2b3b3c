Imports System.ServiceProcess
Imports System.Configuration.Install
Imports System.IO.Ports
Imports System.Threading

Partial Module Module2_8
    ''' <summary>
    ''' Handles one closing event whose 16 fields arrive by position in array_cierre_cid_m8. It
    ''' first tries to attribute the closing to a user of the account. If that fails, it records the
    ''' event with the generic descrip text instead. Either way it writes one pending or history
    ''' row, calls varios_cierre and starts a notification thread.
    ''' </summary>
    Friend Sub cierre_CID(ByVal array_cierre_cid_m8() As Object)
        Dim cuenta_pas As Object = array_cierre_cid_m8(0)
        Dim num_part As Object = array_cierre_cid_m8(1)
        Dim cod_evento As Object = array_cierre_cid_m8(2)
        Dim part As Object = array_cierre_cid_m8(3)
        Dim nom_evento As Object = array_cierre_cid_m8(4)
        Dim trad_ev As Object = array_cierre_cid_m8(5)
        Dim descrip As Object = array_cierre_cid_m8(6)
        Dim codigo_SIA As Object = array_cierre_cid_m8(7)
        Dim particion As Object = array_cierre_cid_m8(8)
        Dim codigo_SIA_CI_custom As Object = array_cierre_cid_m8(9)
        Dim zona As Object = array_cierre_cid_m8(10)
        Dim prior_2 As Object = array_cierre_cid_m8(11)
        Dim grupo As Object = array_cierre_cid_m8(12)
        Dim subgrupo As Object = array_cierre_cid_m8(13)
        Dim cod_filtro As Object = array_cierre_cid_m8(14)
        ' Fallback user number, used only when part carries no usable value.
        Dim user_hor_cie As Object = array_cierre_cid_m8(15)

        Dim rs2 As New ADODB.Recordset
        Dim rs3 As ADODB.Recordset
        Dim array_sms_whats(3) As String
        array_sms_whats(0) = "" : array_sms_whats(1) = "" : array_sms_whats(2) = ""

        Try
            ' Val returns 0 for "0", for an empty string and for non-numeric text, so any of these
            ' is replaced. For example, part "0" with user_hor_cie 5 becomes 5, and the user text
            ' reads "Name - (5)".
            If Val(part) = 0 And user_hor_cie > 0 Then
                part = user_hor_cie
            End If

            ' Quotes are doubled so names containing an apostrophe still form valid SQL, and & ""
            ' turns Nothing into an empty string. The rows are only read.
            rs2.Open("select * from usuarios where cuenta_mst = '" & Replace(cuenta_pas & "", "'", "''") & "' and num_part = '" & Replace(num_part & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Try
                ' The user path runs only for a filter code shorter than 3 characters; Len of
                ' Nothing is 0, so a missing filter also qualifies. Longer codes skip directly to
                ' the generic path after this Try block.
                If Len(cod_filtro) < 3 Then
                    ' When verifica_evento returns False, or no row passes us_zn1_id, the loop
                    ' ends without a jump and the generic path below handles the event.
                    If verifica_evento(cod_evento, nom_evento) Then
                        Do While Not rs2.EOF
                            ' Only the first user row accepted by us_zn1_id is used, because its
                            ' branch ends with GoTo salint.
                            If us_zn1_id(rs2.Fields("usr").Value.ToString, part) = True Then
                                rs3 = New ADODB.Recordset
                                ' If no deshabilita_est row matches the custom code (EOF), the
                                ' event goes to the pending table via temp_dat_id_m8. If a row
                                ' does exist, the code below writes it straight to history
                                ' instead.
                                rs3.Open("select * from deshabilita_est where numero = '" & Replace(codigo_SIA_CI_custom & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                If rs3.EOF = True Then
                                    Try
                                        ' When pasada_cierre reports a late closing, the event
                                        ' name is replaced by a fixed text in the configured
                                        ' language. Otherwise nom_evento is kept.
                                        If pasada_cierre(cuenta_pas, num_part) = True Then
                                            If idioma = "English" Then
                                                ' The event code and zone are joined, so "401" with
                                                ' zone "3" gives "401 - (3)". The user's nombre gets
                                                ' the part number appended the same way.
                                                temp_dat_id_m8(New String() {cuenta_pas, codigo_SIA, particion, "CLOSING TIME PAST", trad_ev, cod_evento & " - (" & zona & ")", rs2.Fields("nombre").Value.ToString & " - (" & part & ")", num_part, codigo_SIA_CI_custom, "C", prior_2, grupo, subgrupo, "", Nothing})
                                            Else
                                                temp_dat_id_m8(New String() {cuenta_pas, codigo_SIA, particion, "CIERRE PASADO DE HORARIO", trad_ev, cod_evento & " - (" & zona & ")", rs2.Fields("nombre").Value.ToString & " - (" & part & ")", num_part, codigo_SIA_CI_custom, "C", prior_2, grupo, subgrupo, "", Nothing})
                                            End If
                                        Else
                                            temp_dat_id_m8(New String() {cuenta_pas, codigo_SIA, particion, nom_evento, trad_ev, cod_evento & " - (" & zona & ")", rs2.Fields("nombre").Value.ToString & " - (" & part & ")", num_part, codigo_SIA_CI_custom, "C", prior_2, grupo, subgrupo, "", Nothing})
                                        End If
                                    Catch ex As Exception
                                        ' A failed insert is only logged, so varios_cierre below
                                        ' still runs for this closing.
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.8 - Pasada Cierre - Cierre_CID")
                                    End Try

                                    Try
                                        ' varios_cierre runs after the record in both the pending
                                        ' and the history branch, and always with the same four
                                        ' arguments.
                                        Call varios_cierre(cuenta_pas, num_part, codigo_SIA, particion)
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.8 - Varios Cierre - Cierre_CID")
                                    End Try
                                    ' Jumping past the history block means each closing is written
                                    ' to exactly one of the two tables.
                                    GoTo sale2
                                End If

                                Try
                                    If pasada_cierre(cuenta_pas, num_part) = True Then
                                        If idioma = "English" Then
                                            ' Now.ToUniversalTime.ToLocalTime yields the local
                                            ' time again. Time and date go into separate fields,
                                            ' in 24-hour HH:mm:ss and day-first dd/MM/yyyy format.
                                            hist_dat_id_m8(New String() {cuenta_pas, num_part, cod_evento, "CLOSING TIME PAST", trad_ev, rs2.Fields("nombre").Value.ToString & " - (" & part & ")", codigo_SIA, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", grupo, subgrupo, Nothing})
                                        Else
                                            ' Because a deshabilita_est row exists, this history
                                            ' row is stamped with the automatic-dispatch remark
                                            ' instead of waiting in the pending table.
                                            hist_dat_id_m8(New String() {cuenta_pas, num_part, cod_evento, "CIERRE PASADO DE HORARIO", trad_ev, rs2.Fields("nombre").Value.ToString & " - (" & part & ")", codigo_SIA, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", grupo, subgrupo, Nothing})
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            ' A closing on schedule keeps its own event name, but
                                            ' otherwise follows the same history layout.
                                            hist_dat_id_m8(New String() {cuenta_pas, num_part, cod_evento, nom_evento, trad_ev, rs2.Fields("nombre").Value.ToString & " - (" & part & ")", codigo_SIA, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", grupo, subgrupo, Nothing})
                                        Else
                                            hist_dat_id_m8(New String() {cuenta_pas, num_part, cod_evento, nom_evento, trad_ev, rs2.Fields("nombre").Value.ToString & " - (" & part & ")", codigo_SIA, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", grupo, subgrupo, Nothing})
                                        End If
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Pasada Cierre - Cierre_CID")
                                End Try

                                Try
                                    ' Same as the pending branch, so the follow-up runs whichever
                                    ' table received the event.
                                    Call varios_cierre(cuenta_pas, num_part, codigo_SIA, particion)
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Varios Cierre - Cierre_CID")
                                End Try
sale2:
                                ' Both branches meet here, so rs3 is closed exactly once for the
                                ' matched user.
                                rs3.Close()

                                ' The notification payload has 15 slots (indices 0–14). Slot 6
                                ' carries the user text, slot 8 the resolved part, and slots 9 and
                                ' 10 are empty. Slot 14 stays Nothing.
                                Dim stri_array_sms_whats_us(14) As String
                                stri_array_sms_whats_us(0) = cuenta_pas
                                stri_array_sms_whats_us(1) = codigo_SIA
                                stri_array_sms_whats_us(2) = particion
                                stri_array_sms_whats_us(3) = nom_evento
                                stri_array_sms_whats_us(4) = trad_ev
                                stri_array_sms_whats_us(5) = cod_evento
                                stri_array_sms_whats_us(6) = rs2.Fields("nombre").Value.ToString & " - (" & part & ")"
                                stri_array_sms_whats_us(7) = num_part
                                stri_array_sms_whats_us(8) = part
                                stri_array_sms_whats_us(9) = ""
                                stri_array_sms_whats_us(10) = ""
                                ' array_sms_whats holds only empty strings at this point, so slots
                                ' 11 to 13 always go out empty.
                                stri_array_sms_whats_us(11) = array_sms_whats(0)
                                stri_array_sms_whats_us(12) = array_sms_whats(1)
                                stri_array_sms_whats_us(13) = array_sms_whats(2)
                                ' thread_sms_whats is a shared field that is replaced on each
                                ' call. Notification runs in the background, and this sub does not
                                ' wait for it.
                                thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(stri_array_sms_whats_us)
                                ' Skipping the generic block prevents a second record and a second
                                ' notification for the same closing.
                                GoTo salint
                            End If
                            ' Rows whose user is rejected by us_zn1_id are skipped until EOF ends
                            ' the loop.
                            rs2.MoveNext()
                        Loop
                    End If
                End If
            Catch ex As Exception
                ' After logging, execution falls through into the generic path below, so the event
                ' is still recorded using descrip.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.8 - codigo_SIA_CI_m8 - " & cuenta_pas & " - " & codigo_SIA & " num_part: " & num_part & " codigo: " & cod_evento & " particion:" & particion & " descrip: " & descrip)
            End Try

            ' Generic path: reached when the filter code is long, the event is not verified, no
            ' user matches, or the user path threw. It repeats the pending/history choice using
            ' descrip in place of a user name.
            rs3 = New ADODB.Recordset
            rs3.Open("select * from deshabilita_est where numero = '" & Replace(codigo_SIA_CI_custom & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' No matching deshabilita_est row means the event is queued as pending, as in the user
            ' branch.
            If rs3.EOF = True Then
                Try
                    If pasada_cierre(cuenta_pas, num_part) = True Then
                        If idioma = "English" Then
                            temp_dat_id_m8(New String() {cuenta_pas, codigo_SIA, particion, "CLOSING TIME PAST", trad_ev, cod_evento & " - (" & zona & ")", descrip & " - (" & part & ")", num_part, codigo_SIA_CI_custom, "C", prior_2, grupo, subgrupo, "", Nothing})
                        Else
                            temp_dat_id_m8(New String() {cuenta_pas, codigo_SIA, particion, "CIERRE PASADO DE HORARIO", trad_ev, cod_evento & " - (" & zona & ")", descrip & " - (" & part & ")", num_part, codigo_SIA_CI_custom, "C", prior_2, grupo, subgrupo, "", Nothing})
                        End If
                    Else
                        ' The descrip text replaces the user's name, still followed by the part
                        ' number in parentheses.
                        temp_dat_id_m8(New String() {cuenta_pas, codigo_SIA, particion, nom_evento, trad_ev, cod_evento & " - (" & zona & ")", descrip & " - (" & part & ")", num_part, codigo_SIA_CI_custom, "C", prior_2, grupo, subgrupo, "", Nothing})
                    End If
                Catch ex As Exception
                    Err.Clear()
                    ' The log line includes the account, codes, partition and description, so a
                    ' failed insert can be traced to its event.
                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Pasada Cierre - Cierre_CID - " & cuenta_pas & " - " & codigo_SIA & " num_part: " & num_part & " codigo: " & cod_evento & " particion:" & particion & " descrip: " & descrip)
                End Try

                Try
                    ' Runs even if the pending insert above failed, because that failure is only
                    ' logged.
                    Call varios_cierre(cuenta_pas, num_part, codigo_SIA, particion)
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Varios Cierre - Cierre_CID - " & cuenta_pas & " - " & codigo_SIA & " num_part: " & num_part & " codigo: " & cod_evento & " particion:" & particion & " descrip: " & descrip)
                End Try
                ' Skips the history block, keeping the one-table-per-event rule.
                GoTo sale
            End If

            Try
                If pasada_cierre(cuenta_pas, num_part) = True Then
                    If idioma = "English" Then
                        ' A disabled code sends the late closing straight to history with the
                        ' automatic-dispatch remark in the chosen language.
                        hist_dat_id_m8(New String() {cuenta_pas, num_part, cod_evento, "CLOSING TIME PAST", trad_ev, descrip & " - (" & part & ")", codigo_SIA, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", grupo, subgrupo, Nothing})
                    Else
                        hist_dat_id_m8(New String() {cuenta_pas, num_part, cod_evento, "CIERRE PASADO DE HORARIO", trad_ev, descrip & " - (" & part & ")", codigo_SIA, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", grupo, subgrupo, Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        ' An on-schedule closing keeps nom_evento in the history row.
                        hist_dat_id_m8(New String() {cuenta_pas, num_part, cod_evento, nom_evento, trad_ev, descrip & " - (" & part & ")", codigo_SIA, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", grupo, subgrupo, Nothing})
                    Else
                        hist_dat_id_m8(New String() {cuenta_pas, num_part, cod_evento, nom_evento, trad_ev, descrip & " - (" & part & ")", codigo_SIA, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", grupo, subgrupo, Nothing})
                    End If
                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.8 - Pasada Cierre - Cierre_CID - " & cuenta_pas & " - " & codigo_SIA & " num_part: " & num_part & " codigo: " & cod_evento & " particion:" & particion & " descrip: " & descrip)
            End Try

            Try
                ' Same follow-up as every other branch, called after the history write.
                Call varios_cierre(cuenta_pas, num_part, codigo_SIA, particion)
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.8 - Varios Cierre - Cierre_CID - " & cuenta_pas & " - " & codigo_SIA & " num_part: " & num_part & " codigo: " & cod_evento & " particion:" & particion & " descrip: " & descrip)
            End Try
sale:
            ' The pending and history branches of the generic path both close rs3 here.
            rs3.Close()

            ' The layout matches the user payload. Only slot 6 differs, built from descrip instead
            ' of a user's nombre.
            Dim stri_array_sms_whats(14) As String
            stri_array_sms_whats(0) = cuenta_pas
            stri_array_sms_whats(1) = codigo_SIA
            stri_array_sms_whats(2) = particion
            stri_array_sms_whats(3) = nom_evento
            stri_array_sms_whats(4) = trad_ev
            stri_array_sms_whats(5) = cod_evento
            stri_array_sms_whats(6) = descrip & " - (" & part & ")"
            stri_array_sms_whats(7) = num_part
            stri_array_sms_whats(8) = part
            stri_array_sms_whats(9) = ""
            stri_array_sms_whats(10) = ""
            stri_array_sms_whats(11) = array_sms_whats(0)
            stri_array_sms_whats(12) = array_sms_whats(1)
            stri_array_sms_whats(13) = array_sms_whats(2)
            ' The field is reassigned here too, so it only ever references the most recently
            ' started notification thread.
            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(stri_array_sms_whats)
' The user path jumps here after starting its own thread, so the generic notification is never
' started twice.
salint:
            rs2.Close()
        Catch ex As Exception
            ' Only failures outside the inner handlers reach this point. rs2 is closed only if its
            ' State shows it open, so an unopened recordset does not raise a second error.
            Err.Clear()
            If rs2 IsNot Nothing Then
                If rs2.State > 0 Then
                    rs2.Filter = ""
                    rs2.Close()
                End If
                rs2 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.8 -  Cierre_CID - " & cuenta_pas & " - " & codigo_SIA & " num_part: " & num_part & " codigo: " & cod_evento & " particion:" & particion & " descrip: " & descrip)
            ' The Windows event log entry names the event code, alongside the detailed errors_log
            ' line above.
            eventlog_control.WriteEntry("Module2.8 - Cierre_CID " & cod_evento)
        End Try
    End Sub
End Module
