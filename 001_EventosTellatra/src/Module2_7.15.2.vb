' Processes one closing event for an account partition. It works out which user performed the
' closing, then records the event either as a pending item through temp_dat_id_m7 or directly in
' history through hist_dat_id. After that it runs varios_cierre and starts
' verifica_group_sms_mail_notify on a new thread for notifications. A user row accepted by
' us_zn1_id supplies the "nombre" shown in the event; when no user matches, or the key or event
' checks fail, the same steps run with tipo_rep as the label instead. A row in deshabilita_est for
' the event code sends the event to history rather than the pending list, pasada_cierre swaps the
' event text for a late-closing message, and failures inside the Try are logged through errors_log
' rather than rethrown.
Imports System.ServiceProcess
Imports System.Threading
Imports System.Configuration.Install
Imports System.Security.Cryptography

Partial Module Module2_7

    ''' <summary>
    ''' Expects at least 16 positional values; the unpacking below runs before the Try, so a shorter
    ''' array throws out of this method to the caller instead of being logged here.
    ''' </summary>
    Private Sub cierre_CID(array_cierre_cid_m7 As Object())

        Dim tx_cod_usuario As Object
        Dim tx_num_part As Object
        Dim tx_code As Object
        Dim tx_usuario As Object
        Dim evento As Object
        Dim my_zona As Object
        Dim tipo_rep As Object
        Dim my_part As Object
        Dim varX As Object
        Dim my_codigo As Object
        Dim teclas As Object
        Dim t_boton As Object
        Dim t_teclado As Object
        Dim tx_dur As Object
        Dim tx_tecla As Object
        Dim tx_block As Object


        ' Array positions are the only contract with the caller, and every local is Object with no
        ' type checks, so reordering here without changing the caller silently swaps values such
        ' as account and partition.
        tx_cod_usuario = array_cierre_cid_m7(0)
        tx_num_part = array_cierre_cid_m7(1)
        tx_code = array_cierre_cid_m7(2)
        tx_usuario = array_cierre_cid_m7(3)
        evento = array_cierre_cid_m7(4)
        my_zona = array_cierre_cid_m7(5)
        tipo_rep = array_cierre_cid_m7(6)
        my_part = array_cierre_cid_m7(7)
        varX = array_cierre_cid_m7(8)
        my_codigo = array_cierre_cid_m7(9)
        teclas = array_cierre_cid_m7(10)
        t_boton = array_cierre_cid_m7(11)
        t_teclado = array_cierre_cid_m7(12)
        tx_dur = array_cierre_cid_m7(13)
        tx_tecla = array_cierre_cid_m7(14)
        tx_block = array_cierre_cid_m7(15)

        ' rs_cierre_usr holds every usuarios row for this account and partition;
        ' rs_cierre_usr_added is created per disabled-code lookup and is always opened before
        ' either label that closes it is reached.
        Dim rs_cierre_usr As New ADODB.Recordset
        Dim rs_cierre_usr_added As ADODB.Recordset


        ' Upper bound 3 gives four slots but only 0 to 2 are set; these three empty strings fill
        ' the last three notification parameters in both paths.
        Dim MyString_res_usr(3) As String
        MyString_res_usr(0) = ""
        MyString_res_usr(1) = ""
        MyString_res_usr(2) = ""


        Try

            ' A user number that Val reads as zero (empty, "0" or non-numeric text) is replaced by
            ' a positive tx_block; And does not short-circuit, so tx_block is compared every time.
            ' Example: tx_usuario "" and tx_block 7 make tx_usuario 7 for matching and labels.
            If Val(tx_usuario) = 0 And tx_block > 0 Then
                tx_usuario = tx_block
            End If

            ' Quotes are doubled so the values stay inside the SQL literals.
            Call rs_cierre_usr.Open("select * from usuarios where cuenta_mst = '" & Replace(tx_cod_usuario & "", "'", "''") & "' and num_part = '" & Replace(tx_num_part & "", "'", "''") & "'", Module1.dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' Any exception inside this block is logged by its Catch, and execution then continues
            ' into the fallback path below, which records the event with tipo_rep as the label.
            Try

                ' Only key values shorter than three characters go through the per-user lookup;
                ' "12" qualifies, while "123" goes straight to the fallback path.
                If Len(tx_tecla) < 3 Then


                    ' When verifica_evento returns False for this code and event text, no user
                    ' lookup happens and the fallback path handles the event.
                    If verifica_evento(tx_code, evento) Then

                        ' Walks the users in order and acts on the first one accepted by
                        ' us_zn1_id; that match leaves through sale_cierre_usr, so later rows are
                        ' never examined.
                        While Not rs_cierre_usr.EOF


                            If us_zn1_id(rs_cierre_usr.Fields("usr").Value.ToString, tx_usuario) Then

                                rs_cierre_usr_added = New ADODB.Recordset

                                ' An empty result means the event code is not listed in
                                ' deshabilita_est, and the event goes to the pending list instead
                                ' of history.
                                rs_cierre_usr_added.Open("select * from deshabilita_est where numero = '" & Replace(my_codigo & "", "'", "''") & "'", Module1.dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)


                                ' No matching row: the event is stored through temp_dat_id_m7 with
                                ' type "C", and the GoTo below skips the history write.
                                If rs_cierre_usr_added.EOF Then

                                    Try
                                        ' When pasada_cierre returns True, the event text becomes
                                        ' a late-closing message in the language chosen by idioma;
                                        ' otherwise evento is kept. Only this write is in this
                                        ' Try, so a failure here still lets varios_cierre run.
                                        If pasada_cierre(tx_cod_usuario, tx_num_part) Then
                                            If idioma = "English" Then

                                                ' The description is the code with the keys in
                                                ' parentheses, and the user field is nombre with the
                                                ' user number. For example, code "401", teclas "3",
                                                ' nombre "Office" and user 7 give "401 - (3)" and
                                                ' "Office - (7)".
                                                temp_dat_id_m7({tx_cod_usuario, my_part, varX, "CLOSING TIME PAST", my_zona, tx_code & " - (" & teclas & ")", rs_cierre_usr.Fields("nombre").Value.ToString & " - (" & tx_usuario & ")", tx_num_part, my_codigo, "C", t_boton, t_teclado, tx_dur, "", Nothing})

                                            Else

                                                temp_dat_id_m7({tx_cod_usuario, my_part, varX, "CIERRE PASADO DE HORARIO", my_zona, tx_code & " - (" & teclas & ")", rs_cierre_usr.Fields("nombre").Value.ToString & " - (" & tx_usuario & ")", tx_num_part, my_codigo, "C", t_boton, t_teclado, tx_dur, "", Nothing})

                                            End If
                                        Else

                                            temp_dat_id_m7({tx_cod_usuario, my_part, varX, evento, my_zona, tx_code & " - (" & teclas & ")", rs_cierre_usr.Fields("nombre").Value.ToString & " - (" & tx_usuario & ")", tx_num_part, my_codigo, "C", t_boton, t_teclado, tx_dur, "", Nothing})

                                        End If
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.7 - Pasada Cierre - Cierre_CID")
                                    End Try

                                    ' Both the success branch and the Catch branch jump to
                                    ' espera_addednot, so a pending write is never followed by the
                                    ' history block, whether varios_cierre succeeds or fails.
                                    Try
                                        varios_cierre(tx_cod_usuario, tx_num_part, my_part, varX)
                                        GoTo espera_addednot
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.7 - Varios Cierre - Cierre_CID")
                                        GoTo espera_addednot
                                    End Try

                                End If

                                ' Reached only when deshabilita_est lists the code: the event goes
                                ' straight to history with an automatic-dispatch note and the
                                ' current time and date.
                                Try
                                    If pasada_cierre(tx_cod_usuario, tx_num_part) Then

                                        If idioma = "English" Then

                                            ' Time and date are formatted as "HH:mm:ss" and
                                            ' "dd/MM/yyyy"; converting Now to UTC and back to
                                            ' local leaves the local clock reading.
                                            hist_dat_id({tx_cod_usuario, tx_num_part, tx_code, "CLOSING TIME PAST", my_zona, rs_cierre_usr.Fields("nombre").Value.ToString & " - (" & tx_usuario & ")", my_part, varX, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", t_teclado, tx_dur, Nothing})

                                        Else

                                            hist_dat_id({tx_cod_usuario, tx_num_part, tx_code, "CIERRE PASADO DE HORARIO", my_zona, rs_cierre_usr.Fields("nombre").Value.ToString & " - (" & tx_usuario & ")", my_part, varX, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", t_teclado, tx_dur, Nothing})

                                        End If


                                    Else

                                        ' Closings that are not late keep the original evento
                                        ' text; only the dispatch note changes with idioma.
                                        If idioma = "English" Then
                                            hist_dat_id({tx_cod_usuario, tx_num_part, tx_code, evento, my_zona, rs_cierre_usr.Fields("nombre").Value.ToString & " - (" & tx_usuario & ")", my_part, varX, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", t_teclado, tx_dur, Nothing})
                                        Else
                                            hist_dat_id({tx_cod_usuario, tx_num_part, tx_code, evento, my_zona, rs_cierre_usr.Fields("nombre").Value.ToString & " - (" & tx_usuario & ")", my_part, varX, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", t_teclado, tx_dur, Nothing})

                                        End If

                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.7 - Pasada Cierre - Cierre_CID")
                                End Try

                                ' varios_cierre runs in its own Try, so a failure there is logged
                                ' without skipping the notification thread below.
                                Try
                                    varios_cierre(tx_cod_usuario, tx_num_part, my_part, varX)
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.7 - Varios Cierre - Cierre_CID")
                                End Try


' The pending and history paths of a matched user join here to close the lookup recordset and send
' notifications.
espera_addednot:
                                rs_cierre_usr_added.Close()

                                ' Upper bound 14 gives 15 slots; indexes 0 to 13 are filled and 14
                                ' stays Nothing. The Object locals are converted to String on
                                ' assignment.
                                Dim ParametersHilos_sms_whats_new_fire(14) As String

                                ParametersHilos_sms_whats_new_fire(0) = tx_cod_usuario
                                ParametersHilos_sms_whats_new_fire(1) = my_part
                                ParametersHilos_sms_whats_new_fire(2) = varX
                                ParametersHilos_sms_whats_new_fire(3) = evento
                                ParametersHilos_sms_whats_new_fire(4) = my_zona
                                ParametersHilos_sms_whats_new_fire(5) = tx_code
                                ' Repeats the matched user's nombre and number, so the
                                ' notification shows the same user text as the recorded event.
                                ParametersHilos_sms_whats_new_fire(6) = rs_cierre_usr.Fields("nombre").Value.ToString & " - (" & tx_usuario & ")"
                                ParametersHilos_sms_whats_new_fire(7) = tx_num_part
                                ParametersHilos_sms_whats_new_fire(8) = tx_usuario
                                ParametersHilos_sms_whats_new_fire(9) = ""
                                ParametersHilos_sms_whats_new_fire(10) = ""
                                ParametersHilos_sms_whats_new_fire(11) = MyString_res_usr(0)
                                ParametersHilos_sms_whats_new_fire(12) = MyString_res_usr(1)
                                ParametersHilos_sms_whats_new_fire(13) = MyString_res_usr(2)

                                ' thread_sms_whats is a module-level field that is overwritten on
                                ' each call; the new thread gets the array as its only argument,
                                ' and this method does not wait for it.
                                thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(ParametersHilos_sms_whats_new_fire)

                                ' Leaving here keeps the fallback path from recording and
                                ' notifying the same event a second time.
                                GoTo sale_cierre_usr


                            End If

                            ' Advances only when the current user did not match, because a matched
                            ' user never returns to this line.
                            rs_cierre_usr.MoveNext()

                        End While

                    End If


                End If

            Catch ex As Exception
                Err.Clear()
                ' The log context carries account, partition, code, partition value and tipo_rep,
                ' so the failing event can be identified.
                errors_log(ex.Message, "Servicio Eventos - Module2.7 - codigo_SIA_CI_m7 - " & tx_cod_usuario & " - " & my_part & " num_part: " & tx_num_part & " codigo: " & tx_code & " particion:" & varX & " descrip: " & tipo_rep)
            End Try

            ' Fallback path, reached when the key is too long, verifica_evento returns False, no
            ' user matches, or the block above threw. It repeats the disabled-code check and the
            ' same writes, using tipo_rep in place of a user's nombre.
            rs_cierre_usr_added = New ADODB.Recordset

            rs_cierre_usr_added.Open("select * from deshabilita_est where numero = '" & Replace(my_codigo & "", "'", "''") & "'", Module1.dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)


            If rs_cierre_usr_added.EOF Then

                Try
                    If pasada_cierre(tx_cod_usuario, tx_num_part) Then
                        If idioma = "English" Then

                            ' Same fields as the matched-user pending write except the user field;
                            ' for example, tipo_rep "Keypad" and user 7 give "Keypad - (7)".
                            temp_dat_id_m7({tx_cod_usuario, my_part, varX, "CLOSING TIME PAST", my_zona, tx_code & " - (" & teclas & ")", tipo_rep & " - (" & tx_usuario & ")", tx_num_part, my_codigo, "C", t_boton, t_teclado, tx_dur, "", Nothing})

                        Else

                            temp_dat_id_m7({tx_cod_usuario, my_part, varX, "CIERRE PASADO DE HORARIO", my_zona, tx_code & " - (" & teclas & ")", tipo_rep & " - (" & tx_usuario & ")", tx_num_part, my_codigo, "C", t_boton, t_teclado, tx_dur, "", Nothing})

                        End If
                    Else

                        temp_dat_id_m7({tx_cod_usuario, my_part, varX, evento, my_zona, tx_code & " - (" & teclas & ")", tipo_rep & " - (" & tx_usuario & ")", tx_num_part, my_codigo, "C", t_boton, t_teclado, tx_dur, "", Nothing})

                    End If
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.7 - Pasada Cierre - Cierre_CID - " & tx_cod_usuario & " - " & my_part & " num_part: " & tx_num_part & " codigo: " & tx_code & " particion:" & varX & " descrip: " & tipo_rep)
                End Try

                ' As in the matched path, both outcomes jump to espera_no_block, so a pending
                ' write is never followed by a history write.
                Try
                    varios_cierre(tx_cod_usuario, tx_num_part, my_part, varX)
                    GoTo espera_no_block
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.7 - Varios Cierre - Cierre_CID - " & tx_cod_usuario & " - " & my_part & " num_part: " & tx_num_part & " codigo: " & tx_code & " particion:" & varX & " descrip: " & tipo_rep)
                    GoTo espera_no_block
                End Try

            End If


            ' Runs only when deshabilita_est lists the code; the text and note choices match the
            ' matched-user history block.
            Try
                If pasada_cierre(tx_cod_usuario, tx_num_part) Then
                    If idioma = "English" Then

                        hist_dat_id({tx_cod_usuario, tx_num_part, tx_code, "CLOSING TIME PAST", my_zona, tipo_rep & " - (" & tx_usuario & ")", my_part, varX, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", t_teclado, tx_dur, Nothing})

                    Else

                        hist_dat_id({tx_cod_usuario, tx_num_part, tx_code, "CIERRE PASADO DE HORARIO", my_zona, tipo_rep & " - (" & tx_usuario & ")", my_part, varX, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", t_teclado, tx_dur, Nothing})

                    End If

                Else
                    If idioma = "English" Then
                        hist_dat_id({tx_cod_usuario, tx_num_part, tx_code, evento, my_zona, tipo_rep & " - (" & tx_usuario & ")", my_part, varX, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", t_teclado, tx_dur, Nothing})
                    Else
                        hist_dat_id({tx_cod_usuario, tx_num_part, tx_code, evento, my_zona, tipo_rep & " - (" & tx_usuario & ")", my_part, varX, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", t_teclado, tx_dur, Nothing})

                    End If
                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.7 - Pasada Cierre - Cierre_CID - " & tx_cod_usuario & " - " & my_part & " num_part: " & tx_num_part & " codigo: " & tx_code & " particion:" & varX & " descrip: " & tipo_rep)
            End Try

            Try
                varios_cierre(tx_cod_usuario, tx_num_part, my_part, varX)
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.7 - Varios Cierre - Cierre_CID - " & tx_cod_usuario & " - " & my_part & " num_part: " & tx_num_part & " codigo: " & tx_code & " particion:" & varX & " descrip: " & tipo_rep)
            End Try


' Joins the pending and history fallback paths; rs_cierre_usr_added was opened above on both.
espera_no_block:

            rs_cierre_usr_added.Close()

            Dim ParametersHilos_sms_whats_cierre_fire(14) As String

            ParametersHilos_sms_whats_cierre_fire(0) = tx_cod_usuario
            ParametersHilos_sms_whats_cierre_fire(1) = my_part
            ParametersHilos_sms_whats_cierre_fire(2) = varX
            ParametersHilos_sms_whats_cierre_fire(3) = evento
            ParametersHilos_sms_whats_cierre_fire(4) = my_zona
            ParametersHilos_sms_whats_cierre_fire(5) = tx_code
            ' The label uses tipo_rep because no user row supplied a name on this path.
            ParametersHilos_sms_whats_cierre_fire(6) = tipo_rep & " - (" & tx_usuario & ")"
            ParametersHilos_sms_whats_cierre_fire(7) = tx_num_part
            ParametersHilos_sms_whats_cierre_fire(8) = tx_usuario
            ParametersHilos_sms_whats_cierre_fire(9) = ""
            ParametersHilos_sms_whats_cierre_fire(10) = ""
            ParametersHilos_sms_whats_cierre_fire(11) = MyString_res_usr(0)
            ParametersHilos_sms_whats_cierre_fire(12) = MyString_res_usr(1)
            ParametersHilos_sms_whats_cierre_fire(13) = MyString_res_usr(2)

            ' Replaces the module-level thread reference with a new notification thread for the
            ' fallback event.
            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(ParametersHilos_sms_whats_cierre_fire)


' The matched-user path and the fallback path both end here, so the users recordset is closed once
' on either path.
sale_cierre_usr:

            rs_cierre_usr.Close()

        Catch ex As Exception
            ' On a failure outside the inner Catch blocks, the users recordset is closed only
            ' while still open (State above zero), its filter cleared first, and the reference
            ' then dropped.
            Err.Clear()
            If Not rs_cierre_usr Is Nothing Then
                If rs_cierre_usr.State > 0 Then
                    rs_cierre_usr.Filter = ""
                    rs_cierre_usr.Close()
                End If
                rs_cierre_usr = Nothing
            End If

            ' Writes the event context to errors_log and a short entry with the code to
            ' eventlog_control, so the failure appears in both logs.
            errors_log(ex.Message, "Servicio Eventos - Module2.7 -  Cierre_CID - " & tx_cod_usuario & " - " & my_part & " num_part: " & tx_num_part & " codigo: " & tx_code & " particion:" & varX & " descrip: " & tipo_rep)
            eventlog_control.WriteEntry("Module2.7 - Cierre_CID " & tx_code)
        End Try

    End Sub


End Module
