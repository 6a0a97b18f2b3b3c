' Records a closing event for an account. It looks up the account's users, takes the first one
' that us_zn1_id accepts for the user type, and records the closing under that user's name; if no
' user is chosen, it records it under the zone value num_zn. When cod_interno has no row in
' deshabilita_est, each record goes to temp_dat_id_m1 with flag "C". When it does have a row, the
' record goes straight to hist_dat_id with an automatic-dispatch note. pasada_cierre decides
' whether the description is replaced by a closing-time-past text in the language set by idioma.
' After recording, varios_cierre runs and a new thread passes the event data to
' verifica_group_sms_mail_notify, with errors caught and logged rather than rethrown.
Partial Module Module2_1

    ''' <summary>
    ''' Expects a positional array with at least 16 elements, indexes 0 to 15. The unpacking below
    ''' sits outside the Try, so a shorter array raises IndexOutOfRangeException straight to the
    ''' caller instead of being logged.
    ''' </summary>
    Private Sub cierre_CID(ByVal array_cierre_cid_m1 As Object())
        '------------------------------
        Dim Datos_usr As ADODB.Recordset
        'multi-cuenta
        Dim num_part As Object = array_cierre_cid_m1(0)
        Dim cta_msr As Object = array_cierre_cid_m1(1)
        Dim cod_SIA As Object = array_cierre_cid_m1(2)
        Dim tipo_us As Object = array_cierre_cid_m1(3)
        Dim descrip_evento As Object = array_cierre_cid_m1(4)
        Dim propiedad As Object = array_cierre_cid_m1(5)
        Dim num_zn As Object = array_cierre_cid_m1(6)
        Dim num_sector As Object = array_cierre_cid_m1(7)
        Dim recup As Object = array_cierre_cid_m1(8)
        Dim cod_interno As Object = array_cierre_cid_m1(9)
        Dim part_rec_n As Object = array_cierre_cid_m1(10)
        Dim zona As Object = array_cierre_cid_m1(11)
        Dim subzona As Object = array_cierre_cid_m1(12)
        Dim empresa As Object = array_cierre_cid_m1(13)
        Dim user_rl As Object = array_cierre_cid_m1(14)
        Dim uss_zn As Object = array_cierre_cid_m1(15)
        Dim myrevento As ADODB.Recordset
        ' Holds four initial elements. They survive into positions 11 to 13 of the rebuilt array
        ' below, because the right-hand side reads usr_array before replacing it.
        Dim usr_array() As String = {"", "", "", Nothing}
        '----------------------------------
        Try
            '--------------
            If (Val(tipo_us) = 0) And (uss_zn > 0) Then
                tipo_us = uss_zn
            End If
            '-
            Datos_usr = New ADODB.Recordset
            ' Single quotes are doubled so each value stays inside its SQL string literal. Note
            ' that cuenta_mst is matched to num_part and num_part to cta_msr.
            Datos_usr.Open("select * from usuarios where cuenta_mst = '" & Replace(CStr(num_part), "'", "''") & "' and num_part = '" & Replace(CStr(cta_msr), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            'if error
            Try
                'omitir_cierre_autom
                If (Len(user_rl) < 3) Then
                    ' Together with the Len(user_rl) < 3 test above (Len of Nothing is 0), this
                    ' gates the user search. A user_rl of three or more characters, or a False
                    ' from verifica_evento, skips straight to the num_zn path below.
                    If verifica_evento(cod_SIA, descrip_evento) Then
                        ' Walks the users in recordset order. Only the first user that us_zn1_id
                        ' accepts is used, because that branch ends with GoTo fin_cierre.
                        While Not (Datos_usr.EOF)
                            If us_zn1_id(Datos_usr.Fields("usr").Value.ToString, tipo_us) Then
                                'verifica_evento_estado
                                myrevento = New ADODB.Recordset
                                ' Whether cod_interno has a row in deshabilita_est picks the
                                ' destination. No row (EOF) sends the event to temp_dat_id_m1; a
                                ' row sends it directly to hist_dat_id with an automatic-dispatch
                                ' note.
                                myrevento.Open("select * from deshabilita_est where numero = '" & Replace(CStr(cod_interno), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                If myrevento.EOF Then
                                    Try
                                        ' When pasada_cierre returns True for the account, a fixed
                                        ' closing-time-past text replaces descrip_evento;
                                        ' otherwise the event's own description is kept.
                                        If pasada_cierre(num_part, cta_msr) Then
                                            If idioma = "English" Then
                                                Try
                                                    ' Element 5 joins code and partition, so cod_SIA
                                                    ' "E1" with part_rec_n "2" gives "E1 - (2)". Element
                                                    ' 6 is the user name with tipo_us in parentheses,
                                                    ' and element 9 is the "C" flag.
                                                    temp_dat_id_m1({num_part, num_sector, recup, "CLOSING TIME PAST", propiedad, cod_SIA & " - (" & part_rec_n & ")", Datos_usr.Fields("nombre").Value.ToString & " - (" & tipo_us & ")", cta_msr, cod_interno, "C", zona, subzona, empresa, "", Nothing})
                                                Catch ex As Exception
                                                    ' Each insert has its own handler, so a failure goes
                                                    ' to the event log and varios_cierre below still
                                                    ' runs.
                                                    Err.Clear()
                                                    eventlog_control.WriteEntry("error :Module2.1 - CierreID 1" & ex.Message)
                                                End Try
                                            Else
                                                Try
                                                    temp_dat_id_m1({num_part, num_sector, recup, "CIERRE PASADO DE HORARIO", propiedad, cod_SIA & " - (" & part_rec_n & ")", Datos_usr.Fields("nombre").Value.ToString & " - (" & tipo_us & ")", cta_msr, cod_interno, "C", zona, subzona, empresa, "", Nothing})
                                                Catch ex As Exception
                                                    Err.Clear()
                                                    eventlog_control.WriteEntry("error :Module2.1 - CierreID 2" & ex.Message)
                                                End Try
                                            End If
                                        Else
                                            Try
                                                temp_dat_id_m1({num_part, num_sector, recup, descrip_evento, propiedad, cod_SIA & " - (" & part_rec_n & ")", Datos_usr.Fields("nombre").Value.ToString & " - (" & tipo_us & ")", cta_msr, cod_interno, "C", zona, subzona, empresa, "", Nothing})
                                            Catch ex As Exception
                                                Err.Clear()
                                                eventlog_control.WriteEntry("error :Module2.1 - CierreID 3" & ex.Message)
                                            End Try
                                        End If
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.1 - Pasada Cierre - Cierre_CID")
                                    End Try
                                    ' Runs whether or not the record insert succeeded, since the
                                    ' insert's errors are already caught above.
                                    Try
                                        varios_cierre(num_part, cta_msr, num_sector, recup)
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.1 - Varios Cierre - Cierre_CID")
                                    End Try
                                Else
                                    Try
                                        If pasada_cierre(num_part, cta_msr) Then
                                            If idioma = "English" Then
                                                ' Time and date come from Now converted to UTC and
                                                ' back, which yields local time, formatted as
                                                ' HH:mm:ss and dd/MM/yyyy. Element 10 is the
                                                ' dispatch note in the idioma language.
                                                hist_dat_id({num_part, cta_msr, cod_SIA, "CLOSING TIME PAST", propiedad, Datos_usr.Fields("nombre").Value.ToString & " - (" & tipo_us & ")", num_sector, recup, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", subzona, empresa, Nothing})
                                            Else
                                                hist_dat_id({num_part, cta_msr, cod_SIA, "CIERRE PASADO DE HORARIO", propiedad, Datos_usr.Fields("nombre").Value.ToString & " - (" & tipo_us & ")", num_sector, recup, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", subzona, empresa, Nothing})
                                            End If
                                        Else
                                            ' In this branch idioma selects only the language of
                                            ' the dispatch note; descrip_evento itself is passed
                                            ' unchanged.
                                            If idioma = "English" Then
                                                hist_dat_id({num_part, cta_msr, cod_SIA, descrip_evento, propiedad, Datos_usr.Fields("nombre").Value.ToString & " - (" & tipo_us & ")", num_sector, recup, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", subzona, empresa, Nothing})
                                            Else
                                                hist_dat_id({num_part, cta_msr, cod_SIA, descrip_evento, propiedad, Datos_usr.Fields("nombre").Value.ToString & " - (" & tipo_us & ")", num_sector, recup, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", subzona, empresa, Nothing})
                                            End If
                                        End If
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.1 - Pasada Cierre - Cierre_CID")
                                    End Try
                                    Try
                                        varios_cierre(num_part, cta_msr, num_sector, recup)
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.1 - Varios Cierre - Cierre_CID")
                                    End Try
                                End If
                                ' Closed here because the code at fin_cierre closes only
                                ' Datos_usr.
                                myrevento.Close()
                                ' Position 6 carries the matched user's name and position 8 the
                                ' resolved tipo_us.
                                usr_array = {num_part, num_sector, recup, descrip_evento, propiedad, cod_SIA, Datos_usr.Fields("nombre").Value.ToString & " - (" & tipo_us & ")", cta_msr, tipo_us, "", "", usr_array(0), usr_array(1), usr_array(2), Nothing}
                                ' thread_sms_whats is reassigned on every call, so it references
                                ' only the most recent notification thread. Nothing waits for the
                                ' thread to finish before returning.
                                thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(usr_array)
                                ' Skips the num_zn path, so the closing is recorded once, under
                                ' this user only.
                                GoTo fin_cierre
                            End If
                            ' Users that us_zn1_id rejects are skipped. If none match, the loop
                            ' ends at EOF and control falls through to the num_zn path.
                            Datos_usr.MoveNext()
                        End While
                    End If
                End If
            Catch ex As Exception
                Err.Clear()
                ' Any exception raised during the user search is logged here, and execution then
                ' continues into the num_zn path below.
                errors_log(ex.Message, "Servicio Eventos - Module2.1 - codigo_SIA_CI_m1 - " & num_part & " - " & num_sector & " num_part: " & cta_msr & " codigo: " & cod_SIA & " particion:" & recup & " descrip: " & num_zn)
            End Try
            'verifica_evento_estado
            myrevento = New ADODB.Recordset
            ' This path is reached when no user qualified, user_rl had three or more characters,
            ' or verifica_evento returned False. It repeats the same deshabilita_est check, but
            ' labels the record with num_zn and tipo_us instead of a user name.
            myrevento.Open("select * from deshabilita_est where numero = '" & Replace(CStr(cod_interno), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If myrevento.EOF Then
                'verificar_pasada de cierre
                Try
                    If pasada_cierre(num_part, cta_msr) Then
                        If idioma = "English" Then
                            Try
                                ' Element 6 is built from num_zn here, so num_zn "Z3" with tipo_us
                                ' 4 gives "Z3 - (4)".
                                temp_dat_id_m1({num_part, num_sector, recup, "CLOSING TIME PAST", propiedad, cod_SIA & " - (" & part_rec_n & ")", num_zn & " - (" & tipo_us & ")", cta_msr, cod_interno, "C", zona, subzona, empresa, "", Nothing})
                            Catch ex As Exception
                                Err.Clear()
                                eventlog_control.WriteEntry("error :Module2.1 - CierreID 4" & ex.Message)
                            End Try
                        Else
                            Try
                                temp_dat_id_m1({num_part, num_sector, recup, "CIERRE PASADO DE HORARIO", propiedad, cod_SIA & " - (" & part_rec_n & ")", num_zn & " - (" & tipo_us & ")", cta_msr, cod_interno, "C", zona, subzona, empresa, "", Nothing})
                            Catch ex As Exception
                                Err.Clear()
                                eventlog_control.WriteEntry("error :Module2.1 - CierreID 5" & ex.Message)
                            End Try
                        End If
                    Else
                        Try
                            temp_dat_id_m1({num_part, num_sector, recup, descrip_evento, propiedad, cod_SIA & " - (" & part_rec_n & ")", num_zn & " - (" & tipo_us & ")", cta_msr, cod_interno, "C", zona, subzona, empresa, "", Nothing})
                        Catch ex As Exception
                            Err.Clear()
                            eventlog_control.WriteEntry("error :Module2.1 - CierreID 6" & ex.Message)
                        End Try
                    End If
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Pasada Cierre - Cierre_CID - " & num_part & " - " & num_sector & " num_part: " & cta_msr & " codigo: " & cod_SIA & " particion:" & recup & " descrip: " & num_zn)
                End Try
                Try
                    ' Runs after either outcome of the insert above, as in the user branch.
                    varios_cierre(num_part, cta_msr, num_sector, recup)
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Varios Cierre - Cierre_CID - " & num_part & " - " & num_sector & " num_part: " & cta_msr & " codigo: " & cod_SIA & " particion:" & recup & " descrip: " & num_zn)
                End Try
            Else
                Try
                    If pasada_cierre(num_part, cta_msr) Then
                        If idioma = "English" Then
                            ' Uses the same hist_dat_id layout as the user branch, with the num_zn
                            ' label at element 5 in place of the user name.
                            hist_dat_id({num_part, cta_msr, cod_SIA, "CLOSING TIME PAST", propiedad, num_zn & " - (" & tipo_us & ")", num_sector, recup, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", subzona, empresa, Nothing})
                        Else
                            hist_dat_id({num_part, cta_msr, cod_SIA, "CIERRE PASADO DE HORARIO", propiedad, num_zn & " - (" & tipo_us & ")", num_sector, recup, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", subzona, empresa, Nothing})
                        End If
                    Else
                        If idioma = "English" Then
                            hist_dat_id({num_part, cta_msr, cod_SIA, descrip_evento, propiedad, num_zn & " - (" & tipo_us & ")", num_sector, recup, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", subzona, empresa, Nothing})
                        Else
                            hist_dat_id({num_part, cta_msr, cod_SIA, descrip_evento, propiedad, num_zn & " - (" & tipo_us & ")", num_sector, recup, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", subzona, empresa, Nothing})
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Pasada Cierre - Cierre_CID - " & num_part & " - " & num_sector & " num_part: " & cta_msr & " codigo: " & cod_SIA & " particion:" & recup & " descrip: " & num_zn)
                End Try
                Try
                    varios_cierre(num_part, cta_msr, num_sector, recup)
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Varios Cierre - Cierre_CID - " & num_part & " - " & num_sector & " num_part: " & cta_msr & " codigo: " & cod_SIA & " particion:" & recup & " descrip: " & num_zn)
                End Try
            End If
            ' Closes the deshabilita_est recordset before the notification is queued.
            myrevento.Close()
            'agregar informacion de grupo de correos
            usr_array = {num_part, num_sector, recup, descrip_evento, propiedad, cod_SIA, num_zn & " - (" & tipo_us & ")", cta_msr, tipo_us, "", "", usr_array(0), usr_array(1), usr_array(2), Nothing}
            ' Starts the notification thread for this path with the same array layout as the user
            ' branch; position 6 holds the num_zn label.
            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(usr_array)
            'call aqui la funcion y un array con la info se coloca en thread 
fin_cierre:
            ' Reached both by the GoTo from the user branch and by falling through from the num_zn
            ' path, so Datos_usr is closed once on either normal path.
            Datos_usr.Close()
        Catch ex As Exception
            '/////////////////////////
            'cerrar recordset adodb //
            '/////////////////////////
            Err.Clear()
            ' Datos_usr is closed only when it was created and is still open. A State of 0 is the
            ' ADO closed state, and calling Close on a closed recordset raises an error.
            If Not Datos_usr Is Nothing Then
                If Datos_usr.State > 0 Then
                    Datos_usr.Filter = ""
                    Datos_usr.Close()
                End If
                ' Drops the reference after closing.
                Datos_usr = Nothing
            End If
            ' Logs the account, sector, code and partition context through errors_log, then writes
            ' an entry naming cod_SIA through eventlog_control.
            errors_log(ex.Message, "Servicio Eventos - Module2.1 -  Cierre_CID - " & num_part & " - " & num_sector & " num_part: " & cta_msr & " codigo: " & cod_SIA & " particion:" & recup & " descrip: " & num_zn)
            eventlog_control.WriteEntry("Module2.1 - Cierre_CID " & cod_SIA)
        End Try
        '--------------------------------
    End Sub

End Module
