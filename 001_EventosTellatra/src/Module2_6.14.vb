Partial Module Module2_6

    ''' <summary>
    ''' Unpacks a positional array of at least 16 slots and records one closing event. The record
    ''' names either the first user of the account and partition that matches the event, or, if none
    ''' matches, the event's own description. Each path writes one record, pending or history, runs
    ''' varios_cierre and starts a background notification thread. The reads on the lines below sit
    ''' outside any Try, so an array shorter than 16 slots throws to the caller. Errors inside the
    ''' Try blocks are logged and swallowed.
    ''' </summary>
    Friend Sub cierre_CID(ByVal array_cierre_cid_m6() As Object)
        Dim cuenta As Object = array_cierre_cid_m6(0)
        Dim num_part As Object = array_cierre_cid_m6(1)
        Dim codigo As Object = array_cierre_cid_m6(2)
        Dim usuario As Object = array_cierre_cid_m6(3)
        Dim dato_4 As Object = array_cierre_cid_m6(4)
        Dim dato_5 As Object = array_cierre_cid_m6(5)
        Dim descrip As Object = array_cierre_cid_m6(6)
        Dim dato_7 As Object = array_cierre_cid_m6(7)
        Dim particion As Object = array_cierre_cid_m6(8)
        Dim numero As Object = array_cierre_cid_m6(9)
        Dim dato_10 As Object = array_cierre_cid_m6(10)
        Dim dato_11 As Object = array_cierre_cid_m6(11)
        Dim dato_12 As Object = array_cierre_cid_m6(12)
        Dim dato_13 As Object = array_cierre_cid_m6(13)
        Dim dato_14 As Object = array_cierre_cid_m6(14)
        Dim usuario_alt As Object = array_cierre_cid_m6(15)

        Dim rs_us As New ADODB.Recordset
        Dim rs_d As ADODB.Recordset

        ' The bound 3 gives four slots, 0 to 3. Only slots 0 to 2 are set, and nothing here
        ' changes them, so the notification arrays always get empty strings in slots 11 to 13.
        Dim array_grupos(3) As String
        array_grupos(0) = ""
        array_grupos(1) = ""
        array_grupos(2) = ""

        Try
            ' Val returns 0 for empty or non-numeric text, so a usuario of "" or "0" together with
            ' a usuario_alt of 12 makes usuario 12. And does not short-circuit, so both
            ' comparisons always run.
            If Val(usuario) = 0 And usuario_alt > 0 Then
                usuario = usuario_alt
            End If

            ' Quotes are doubled so each value stays inside its SQL literal. The recordset
            ' stays open until the cerrar_usuarios label or the outer Catch closes it.
            rs_us.Open("select * from usuarios where cuenta_mst = '" & Replace(Convert.ToString(cuenta), "'", "''") & "' and num_part = '" & Replace(Convert.ToString(num_part), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            Try
                ' Len of Nothing is 0, so an empty dato_14 enters the user scan. A value such as
                ' "ABC" skips straight to the fallback block below.
                If Len(dato_14) < 3 Then

                    ' When verifica_evento returns False, no user is scanned and the event is
                    ' recorded by the fallback with descrip.
                    If verifica_evento(codigo, dato_4) = True Then
                        ' The scan stops at the first row for which us_zn1_id returns True. Later
                        ' matching users are never used.
                        Do Until rs_us.EOF = True
                            If us_zn1_id(rs_us.Fields("usr").Value.ToString, usuario) = True Then
                                rs_d = New ADODB.Recordset
                                ' EOF on this lookup means deshabilita_est has no row for numero.
                                ' That case writes a pending record. A found row writes a history
                                ' record instead.
                                rs_d.Open("select * from deshabilita_est where numero = '" & Replace(Convert.ToString(numero), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                If rs_d.EOF = True Then
                                    Try
                                        ' When pasada_cierre returns True, the fixed late-closing
                                        ' text replaces dato_4 as the event description. Only
                                        ' idioma "English" gives the English text; any other value
                                        ' gives Spanish.
                                        If pasada_cierre(cuenta, num_part) = True Then
                                            If idioma = "English" Then
                                                ' The array is positional, so the slot order must
                                                ' match what temp_dat_id_m6 reads. Slot 5 joins
                                                ' codigo and dato_10, and slot 6 joins the user name
                                                ' and usuario, for example "name - (7)". Slot 9 is
                                                ' always "C".
                                                temp_dat_id_m6({cuenta, dato_7, particion, "CLOSING TIME PAST", dato_5, codigo & " - (" & dato_10 & ")", rs_us.Fields("nombre").Value.ToString & " - (" & usuario & ")", num_part, numero, "C", dato_11, dato_12, dato_13, "", Nothing})
                                            Else
                                                temp_dat_id_m6({cuenta, dato_7, particion, "CIERRE PASADO DE HORARIO", dato_5, codigo & " - (" & dato_10 & ")", rs_us.Fields("nombre").Value.ToString & " - (" & usuario & ")", num_part, numero, "C", dato_11, dato_12, dato_13, "", Nothing})
                                            End If
                                        Else
                                            ' No language switch is needed here because dato_4 is
                                            ' passed unchanged.
                                            temp_dat_id_m6({cuenta, dato_7, particion, dato_4, dato_5, codigo & " - (" & dato_10 & ")", rs_us.Fields("nombre").Value.ToString & " - (" & usuario & ")", num_part, numero, "C", dato_11, dato_12, dato_13, "", Nothing})
                                        End If
                                    Catch ex As Exception
                                        Err.Clear()
                                        ' Each step has its own Try, so a failed record write is
                                        ' logged and varios_cierre still runs.
                                        errors_log(ex.Message, "Servicio Eventos - Module2.6 - Pasada Cierre - Cierre_CID")
                                    End Try

                                    Try
                                        varios_cierre(cuenta, num_part, dato_7, particion)
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.6 - Varios Cierre - Cierre_CID")
                                    End Try

                                Else
                                    ' This branch adds an automatic-dispatch note in the chosen
                                    ' language and writes to history through hist_dat_id instead
                                    ' of the pending list.
                                    Try
                                        If pasada_cierre(cuenta, num_part) = True Then
                                            If idioma = "English" Then
                                                ' Time and date are taken when the record is
                                                ' written. Converting Now to UTC and back gives the
                                                ' local clock. The formats are 24-hour time and a
                                                ' day-first date, for example 14:05:09.
                                                hist_dat_id({cuenta, num_part, codigo, "CLOSING TIME PAST", dato_5, rs_us.Fields("nombre").Value.ToString & " - (" & usuario & ")", dato_7, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", dato_12, dato_13, Nothing})
                                            Else
                                                hist_dat_id({cuenta, num_part, codigo, "CIERRE PASADO DE HORARIO", dato_5, rs_us.Fields("nombre").Value.ToString & " - (" & usuario & ")", dato_7, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", dato_12, dato_13, Nothing})
                                            End If
                                        Else
                                            If idioma = "English" Then
                                                hist_dat_id({cuenta, num_part, codigo, dato_4, dato_5, rs_us.Fields("nombre").Value.ToString & " - (" & usuario & ")", dato_7, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", dato_12, dato_13, Nothing})
                                            Else
                                                hist_dat_id({cuenta, num_part, codigo, dato_4, dato_5, rs_us.Fields("nombre").Value.ToString & " - (" & usuario & ")", dato_7, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", dato_12, dato_13, Nothing})
                                            End If
                                        End If
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.6 - Pasada Cierre - Cierre_CID")
                                    End Try

                                    Try
                                        varios_cierre(cuenta, num_part, dato_7, particion)
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.6 - Varios Cierre - Cierre_CID")
                                    End Try

                                End If

                                ' rs_d is closed only after both branches have run. An exception
                                ' before this line leaves it open.
                                rs_d.Close()

                                ' The bound 14 gives 15 slots. Slots 9 and 10 are empty strings
                                ' and slot 14 stays Nothing. Here slot 3 holds the raw dato_4 even
                                ' when a late-closing text was recorded.
                                Dim array_whats(14) As String
                                array_whats(0) = cuenta
                                array_whats(1) = dato_7
                                array_whats(2) = particion
                                array_whats(3) = dato_4
                                array_whats(4) = dato_5
                                array_whats(5) = codigo
                                array_whats(6) = rs_us.Fields("nombre").Value.ToString & " - (" & usuario & ")"
                                array_whats(7) = num_part
                                array_whats(8) = usuario
                                array_whats(9) = ""
                                array_whats(10) = ""
                                array_whats(11) = array_grupos(0)
                                array_whats(12) = array_grupos(1)
                                array_whats(13) = array_grupos(2)

                                ' thread_sms_whats is shared and is replaced on every call. Start
                                ' passes the array as the thread's object argument, and the method
                                ' never waits for the thread to finish.
                                thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(array_whats)

                                ' Jumping past the fallback means one matched user gives exactly
                                ' one record, one varios_cierre call and one notification thread.
                                GoTo cerrar_usuarios
                            End If
                            ' The loop only advances for rows that did not match, because a match
                            ' always leaves through the GoTo.
                            rs_us.MoveNext()
                        Loop
                    End If
                End If
            Catch ex As Exception
                ' An exception from the scan ends it, is logged with the event's fields, and lets
                ' execution continue into the fallback block below. That happens even if a record
                ' was already written for a matched user.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.6 - codigo_SIA_CI_m6 - " & cuenta & " - " & dato_7 & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
            End Try

            ' The fallback is reached when dato_14 has 3 or more characters, verifica_evento is
            ' False, no user matched, or the scan threw. It repeats the same pending-or-history
            ' choice, but builds the name slot from descrip instead of a user name.
            rs_d = New ADODB.Recordset
            rs_d.Open("select * from deshabilita_est where numero = '" & Replace(Convert.ToString(numero), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_d.EOF = True Then
                Try
                    If pasada_cierre(cuenta, num_part) = True Then
                        If idioma = "English" Then
                            ' These arrays match the matched-user path slot for slot, except that
                            ' slot 6 comes from descrip.
                            temp_dat_id_m6({cuenta, dato_7, particion, "CLOSING TIME PAST", dato_5, codigo & " - (" & dato_10 & ")", descrip & " - (" & usuario & ")", num_part, numero, "C", dato_11, dato_12, dato_13, "", Nothing})
                        Else
                            temp_dat_id_m6({cuenta, dato_7, particion, "CIERRE PASADO DE HORARIO", dato_5, codigo & " - (" & dato_10 & ")", descrip & " - (" & usuario & ")", num_part, numero, "C", dato_11, dato_12, dato_13, "", Nothing})
                        End If
                    Else
                        temp_dat_id_m6({cuenta, dato_7, particion, dato_4, dato_5, codigo & " - (" & dato_10 & ")", descrip & " - (" & usuario & ")", num_part, numero, "C", dato_11, dato_12, dato_13, "", Nothing})
                    End If
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - Pasada Cierre - Cierre_CID - " & cuenta & " - " & dato_7 & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                End Try

                Try
                    varios_cierre(cuenta, num_part, dato_7, particion)
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - Varios Cierre - Cierre_CID - " & cuenta & " - " & dato_7 & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                End Try

            Else
                Try
                    If pasada_cierre(cuenta, num_part) = True Then
                        If idioma = "English" Then
                            ' Apart from slot 5, these history arrays are the same as in the
                            ' matched-user path.
                            hist_dat_id({cuenta, num_part, codigo, "CLOSING TIME PAST", dato_5, descrip & " - (" & usuario & ")", dato_7, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", dato_12, dato_13, Nothing})
                        Else
                            hist_dat_id({cuenta, num_part, codigo, "CIERRE PASADO DE HORARIO", dato_5, descrip & " - (" & usuario & ")", dato_7, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", dato_12, dato_13, Nothing})
                        End If
                    Else
                        If idioma = "English" Then
                            hist_dat_id({cuenta, num_part, codigo, dato_4, dato_5, descrip & " - (" & usuario & ")", dato_7, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", dato_12, dato_13, Nothing})
                        Else
                            hist_dat_id({cuenta, num_part, codigo, dato_4, dato_5, descrip & " - (" & usuario & ")", dato_7, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", dato_12, dato_13, Nothing})
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - Pasada Cierre - Cierre_CID - " & cuenta & " - " & dato_7 & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                End Try

                Try
                    varios_cierre(cuenta, num_part, dato_7, particion)
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - Varios Cierre - Cierre_CID - " & cuenta & " - " & dato_7 & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                End Try

            End If

            ' If rs_d.Open throws, this line is skipped and the outer Catch handles the error.
            rs_d.Close()

            ' This array has the same 15-slot layout as array_whats. Slot 6 comes from descrip,
            ' and slot 14 stays Nothing.
            Dim array_whats_1(14) As String
            array_whats_1(0) = cuenta
            array_whats_1(1) = dato_7
            array_whats_1(2) = particion
            array_whats_1(3) = dato_4
            array_whats_1(4) = dato_5
            array_whats_1(5) = codigo
            array_whats_1(6) = descrip & " - (" & usuario & ")"
            array_whats_1(7) = num_part
            array_whats_1(8) = usuario
            array_whats_1(9) = ""
            array_whats_1(10) = ""
            array_whats_1(11) = array_grupos(0)
            array_whats_1(12) = array_grupos(1)
            array_whats_1(13) = array_grupos(2)

            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(array_whats_1)

' Both paths reach this label, so rs_us is closed once whether or not a user matched.
cerrar_usuarios:
            rs_us.Close()

        Catch ex As Exception
            ' The outer Catch handles failures outside the inner Try blocks, such as the
            ' rs_us.Open query or the fallback's rs_d.Open lookup.
            Err.Clear()
            If rs_us IsNot Nothing Then
                ' A State above 0 means the recordset is open, because ADO's closed state is 0.
                ' The filter is reset before Close.
                If rs_us.State > 0 Then
                    rs_us.Filter = ""
                    rs_us.Close()
                End If
                rs_us = Nothing
            End If

            errors_log(ex.Message, "Servicio Eventos - Module2.6 -  Cierre_CID - " & cuenta & " - " & dato_7 & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
            ' The event log entry carries only the code. The full field detail goes to errors_log
            ' on the line above.
            eventlog_control.WriteEntry("Module2.6 - Cierre_CID " & codigo)
        End Try
    End Sub

End Module
