Imports System.ServiceProcess
Imports System.Configuration.Install
Imports Utilidades_Visual
Partial Module Module2_7

    ''' <summary>
    ''' Handles one closing event in two stages. First it searches the users of the account and
    ''' partition for the first one that us_zn1_id ties to the event's zone, and labels the event
    ''' with that user's name. If no user is found, or the search is skipped or fails, it falls
    ''' through to a generic path that labels the event with desc_latico_cierre_cid. Either path
    ''' runs the same steps: the deshabilita_est lookup, the late-closing check, varios_cierre and
    ''' the notification thread.
    ''' </summary>
    Friend Sub cierre_CID(ByVal array_cierre_cid_m7 As Object())
    ' Description: A type of event is received in CID format
    ' to be ensured that the system in which periods of inhibition. This
    ' for clients using this functionality.
    '! Date      27-12-2011
    Dim cuenta_cierre_cid = array_cierre_cid_m7(0)
    ' These index reads, together with the one above, sit outside any Try. The caller must pass at
    ' least sixteen elements, otherwise the exception leaves this method unlogged.
    Dim num_part_cierre_cid = array_cierre_cid_m7(1)
    Dim cod_event_cierre_cid = array_cierre_cid_m7(2)
    Dim zone_cierre_cid = array_cierre_cid_m7(3)
    Dim contact_cierre_cid = array_cierre_cid_m7(4)
    Dim cod_cid_cierre_cid = array_cierre_cid_m7(5)
    Dim desc_latico_cierre_cid = array_cierre_cid_m7(6)
    Dim zona1_cierre_cid = array_cierre_cid_m7(7)
    Dim particion_cierre_cid = array_cierre_cid_m7(8)
    Dim num_latico_cierre_cid = array_cierre_cid_m7(9)
    Dim desc_cod_cierre_cid = array_cierre_cid_m7(10)
    Dim sist_cierre_cid = array_cierre_cid_m7(11)
    Dim dato1_cierre_cid = array_cierre_cid_m7(12)
    Dim dato2_cierre_cid = array_cierre_cid_m7(13)
    Dim dato3_cierre_cid = array_cierre_cid_m7(14)
    ' rem_cierre_cid is compared numerically below through late binding, so it must hold something
    ' convertible to a number.
    Dim rem_cierre_cid = array_cierre_cid_m7(15)
        ' rs_us is created before the Try so the outer Catch can test its State and close it
        ' whatever point the failure reached.
        Dim rs_us As New ADODB.Recordset
    Dim rs_latico As ADODB.Recordset
    ' All four slots start empty and are never reassigned here. Only the first three are
    ' forwarded, so notification slots 11 to 13 are always empty strings.
    Dim vars_cierre_m7 As String() = {"", "", "", Nothing}
    Dim array_sms_whats_mail_m7 As String()

    Try
            ' When the reported zone evaluates to zero, the rem value stands in for it. For
            ' example, zone "000" gives Val 0 and, with rem 5, the zone becomes 5, which is then
            ' used for the user match and the displayed labels.
            If Val(zone_cierre_cid) = 0 And rem_cierre_cid > 0 Then
            zone_cierre_cid = rem_cierre_cid
        End If
        ' Single quotes are doubled so a value such as O'Hara becomes O''Hara inside the SQL
        ' literal.
        rs_us.Open("select * from usuarios where cuenta_mst = '" & Replace(CStr(cuenta_cierre_cid), "'", "''") & "' and num_part = '" & Replace(CStr(num_part_cierre_cid), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Try
            ' The user search only runs when dato3 is shorter than three characters. Len of
            ' Nothing is 0, so a missing value also qualifies.
            If Microsoft.VisualBasic.Len(dato3_cierre_cid) < 3 Then
                ' When verifica_evento returns anything but True, the user search is skipped and
                ' control goes to the generic path after this block.
                If verifica_evento(cod_event_cierre_cid, contact_cierre_cid) = True Then
                    Do While rs_us.EOF = False
                            ' The first user for which us_zn1_id returns True is processed. The
                            ' GoTo below then ends the loop, so later matching users are never
                            ' handled.
                            If us_zn1_id(rs_us.Fields("usr").Value.ToString, zone_cierre_cid) = True Then
                                rs_latico = New ADODB.Recordset
                                ' A missing row in deshabilita_est for this number routes the
                                ' event to temp_dat_id_m7. A present row routes it to hist_dat_id
                                ' with the automatic-dispatch remark instead.
                                rs_latico.Open("select * from deshabilita_est where numero = '" & Replace(CStr(num_latico_cierre_cid), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                                If rs_latico.EOF() Then
                                    Try
                                        ' When pasada_cierre returns True, the contact text in
                                        ' slot 3 is replaced by the late-closing label in the
                                        ' language chosen by idioma.
                                        If pasada_cierre(cuenta_cierre_cid, num_part_cierre_cid) = True Then
                                            If idioma = "English" Then
                                                ' Slot 5 joins code and description, for example
                                                ' "401 - (Closing)". Slot 6 joins the user's name
                                                ' and the zone, for example "name - (5)". Slot 9 is
                                                ' the fixed "C".
                                                temp_dat_id_m7({cuenta_cierre_cid, zona1_cierre_cid, particion_cierre_cid, "CLOSING TIME PAST", cod_cid_cierre_cid, cod_event_cierre_cid & " - (" & desc_cod_cierre_cid & ")", rs_us.Fields("nombre").Value.ToString & " - (" & zone_cierre_cid & ")", num_part_cierre_cid, num_latico_cierre_cid, "C", sist_cierre_cid, dato1_cierre_cid, dato2_cierre_cid, "", Nothing})
                                            Else
                                                temp_dat_id_m7({cuenta_cierre_cid, zona1_cierre_cid, particion_cierre_cid, "CIERRE PASADO DE HORARIO", cod_cid_cierre_cid, cod_event_cierre_cid & " - (" & desc_cod_cierre_cid & ")", rs_us.Fields("nombre").Value.ToString & " - (" & zone_cierre_cid & ")", num_part_cierre_cid, num_latico_cierre_cid, "C", sist_cierre_cid, dato1_cierre_cid, dato2_cierre_cid, "", Nothing})
                                            End If
                                        Else
                                            ' When the closing is not late, the contact text is
                                            ' passed as received, so no language choice is needed
                                            ' here.
                                            temp_dat_id_m7({cuenta_cierre_cid, zona1_cierre_cid, particion_cierre_cid, contact_cierre_cid, cod_cid_cierre_cid, cod_event_cierre_cid & " - (" & desc_cod_cierre_cid & ")", rs_us.Fields("nombre").Value.ToString & " - (" & zone_cierre_cid & ")", num_part_cierre_cid, num_latico_cierre_cid, "C", sist_cierre_cid, dato1_cierre_cid, dato2_cierre_cid, "", Nothing})
                                        End If
                                    Catch ex As Exception
                                        ' Err.Clear resets the VB Err object. The failure is only
                                        ' logged, so varios_cierre still runs in its own Try
                                        ' below.
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.7 - Pasada Cierre - Cierre_CID")
                                    End Try
                                    Try
                                        ' varios_cierre gets the same four arguments on every path
                                        ' and runs whether or not the step before it succeeded.
                                        varios_cierre(cuenta_cierre_cid, num_part_cierre_cid, zona1_cierre_cid, particion_cierre_cid)
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.7 - Varios Cierre - Cierre_CID")
                                    End Try
                                Else
                                    Try
                                        If pasada_cierre(cuenta_cierre_cid, num_part_cierre_cid) = True Then
                                            If idioma = "English" Then
                                                ' The history record has its own layout: num_part
                                                ' comes second, the bare event code third, and then
                                                ' the local time and date as HH:mm:ss and
                                                ' dd/MM/yyyy. Now.ToUniversalTime.ToLocalTime gives
                                                ' back the local time.
                                                hist_dat_id(New String() {cuenta_cierre_cid, num_part_cierre_cid, cod_event_cierre_cid, "CLOSING TIME PAST", cod_cid_cierre_cid, rs_us.Fields("nombre").Value.ToString & " - (" & zone_cierre_cid & ")", zona1_cierre_cid, particion_cierre_cid, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", dato1_cierre_cid, dato2_cierre_cid, Nothing})
                                            Else
                                                hist_dat_id(New String() {cuenta_cierre_cid, num_part_cierre_cid, cod_event_cierre_cid, "CIERRE PASADO DE HORARIO", cod_cid_cierre_cid, rs_us.Fields("nombre").Value.ToString & " - (" & zone_cierre_cid & ")", zona1_cierre_cid, particion_cierre_cid, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", dato1_cierre_cid, dato2_cierre_cid, Nothing})
                                            End If
                                        Else
                                            If idioma = "English" Then
                                                ' When the closing is not late, only the remark text
                                                ' depends on idioma, and slot 3 carries the contact
                                                ' text unchanged.
                                                hist_dat_id(New String() {cuenta_cierre_cid, num_part_cierre_cid, cod_event_cierre_cid, contact_cierre_cid, cod_cid_cierre_cid, rs_us.Fields("nombre").Value.ToString & " - (" & zone_cierre_cid & ")", zona1_cierre_cid, particion_cierre_cid, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", dato1_cierre_cid, dato2_cierre_cid, Nothing})
                                            Else
                                                hist_dat_id(New String() {cuenta_cierre_cid, num_part_cierre_cid, cod_event_cierre_cid, contact_cierre_cid, cod_cid_cierre_cid, rs_us.Fields("nombre").Value.ToString & " - (" & zone_cierre_cid & ")", zona1_cierre_cid, particion_cierre_cid, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", dato1_cierre_cid, dato2_cierre_cid, Nothing})
                                            End If
                                        End If
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.7 - Pasada Cierre - Cierre_CID")
                                    End Try
                                    Try
                                        varios_cierre(cuenta_cierre_cid, num_part_cierre_cid, zona1_cierre_cid, particion_cierre_cid)
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.7 - Varios Cierre - Cierre_CID")
                                    End Try
                                End If
                            ' The deshabilita_est recordset is closed on both branches before the
                            ' notification is built.
                            rs_latico.Close()
                                ' The notification array has fifteen slots. The zone goes in slot
                                ' 8, slots 9 and 10 are empty, and the last slot is Nothing.
                                array_sms_whats_mail_m7 = {cuenta_cierre_cid, zona1_cierre_cid, particion_cierre_cid, contact_cierre_cid, cod_cid_cierre_cid, cod_event_cierre_cid, rs_us.Fields("nombre").Value.ToString & " - (" & zone_cierre_cid & ")", num_part_cierre_cid, zone_cierre_cid, "", "", vars_cierre_m7(0), vars_cierre_m7(1), vars_cierre_m7(2), Nothing}
                                ' thread_sms_whats is reassigned on every call. The method starts
                                ' the thread with the array and does not wait for it.
                                thread_sms_whats = New System.Threading.Thread(New System.Threading.ParameterizedThreadStart(AddressOf verifica_group_sms_mail_notify))
                                thread_sms_whats.Start(array_sms_whats_mail_m7)
                                ' Jumping to fin_cierre skips the generic path, so a matched user
                                ' and the generic description never both produce a record for one
                                ' event.
                                GoTo fin_cierre
                            End If
                        ' When the loop runs out without a match, control leaves the If blocks and
                        ' reaches the generic path.
                        rs_us.MoveNext()
                    Loop
                End If
            End If
        Catch ex As Exception
            ' A failure anywhere in the user search is logged with the event's context, and
            ' processing continues into the generic path below.
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - codigo_SIA_CI_m7 - " & cuenta_cierre_cid & " - " & zona1_cierre_cid & " num_part: " & num_part_cierre_cid & " codigo: " & cod_event_cierre_cid & " particion:" & particion_cierre_cid & " descrip: " & desc_latico_cierre_cid)
        End Try
        ' The generic path repeats the lookup and branching above. Slot 6 uses
        ' desc_latico_cierre_cid in place of a user name, for example "description - (5)".
        rs_latico = New ADODB.Recordset
        rs_latico.Open("select * from deshabilita_est where numero = '" & Replace(CStr(num_latico_cierre_cid), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_latico.EOF() Then
            Try
                ' The same late-closing test picks the label: the fixed text when pasada_cierre is
                ' True, the contact text otherwise.
                If pasada_cierre(cuenta_cierre_cid, num_part_cierre_cid) = True Then
                    If idioma = "English" Then
                        temp_dat_id_m7({cuenta_cierre_cid, zona1_cierre_cid, particion_cierre_cid, "CLOSING TIME PAST", cod_cid_cierre_cid, cod_event_cierre_cid & " - (" & desc_cod_cierre_cid & ")", desc_latico_cierre_cid & " - (" & zone_cierre_cid & ")", num_part_cierre_cid, num_latico_cierre_cid, "C", sist_cierre_cid, dato1_cierre_cid, dato2_cierre_cid, "", Nothing})
                    Else
                        temp_dat_id_m7({cuenta_cierre_cid, zona1_cierre_cid, particion_cierre_cid, "CIERRE PASADO DE HORARIO", cod_cid_cierre_cid, cod_event_cierre_cid & " - (" & desc_cod_cierre_cid & ")", desc_latico_cierre_cid & " - (" & zone_cierre_cid & ")", num_part_cierre_cid, num_latico_cierre_cid, "C", sist_cierre_cid, dato1_cierre_cid, dato2_cierre_cid, "", Nothing})
                    End If
                Else
                    temp_dat_id_m7({cuenta_cierre_cid, zona1_cierre_cid, particion_cierre_cid, contact_cierre_cid, cod_cid_cierre_cid, cod_event_cierre_cid & " - (" & desc_cod_cierre_cid & ")", desc_latico_cierre_cid & " - (" & zone_cierre_cid & ")", num_part_cierre_cid, num_latico_cierre_cid, "C", sist_cierre_cid, dato1_cierre_cid, dato2_cierre_cid, "", Nothing})
                End If
            Catch ex As Exception
                Err.Clear()
                ' The log context adds the account, zone, partition and code, because this path
                ' cannot name a user.
                errors_log(ex.Message, "Servicio Eventos - Module2.7 - Pasada Cierre - Cierre_CID - " & cuenta_cierre_cid & " - " & zona1_cierre_cid & " num_part: " & num_part_cierre_cid & " codigo: " & cod_event_cierre_cid & " particion:" & particion_cierre_cid & " descrip: " & desc_latico_cierre_cid)
            End Try
            Try
                varios_cierre(cuenta_cierre_cid, num_part_cierre_cid, zona1_cierre_cid, particion_cierre_cid)
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.7 - Varios Cierre - Cierre_CID - " & cuenta_cierre_cid & " - " & zona1_cierre_cid & " num_part: " & num_part_cierre_cid & " codigo: " & cod_event_cierre_cid & " particion:" & particion_cierre_cid & " descrip: " & desc_latico_cierre_cid)
            End Try
        Else
            Try
                ' This path is taken when deshabilita_est holds the number. The event is written
                ' straight to history with the automatic-dispatch remark, and only the remark and
                ' label language depend on idioma.
                If pasada_cierre(cuenta_cierre_cid, num_part_cierre_cid) = True Then
                    If idioma = "English" Then
                        hist_dat_id(New String() {cuenta_cierre_cid, num_part_cierre_cid, cod_event_cierre_cid, "CLOSING TIME PAST", cod_cid_cierre_cid, desc_latico_cierre_cid & " - (" & zone_cierre_cid & ")", zona1_cierre_cid, particion_cierre_cid, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", dato1_cierre_cid, dato2_cierre_cid, Nothing})
                    Else
                        hist_dat_id(New String() {cuenta_cierre_cid, num_part_cierre_cid, cod_event_cierre_cid, "CIERRE PASADO DE HORARIO", cod_cid_cierre_cid, desc_latico_cierre_cid & " - (" & zone_cierre_cid & ")", zona1_cierre_cid, particion_cierre_cid, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", dato1_cierre_cid, dato2_cierre_cid, Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id(New String() {cuenta_cierre_cid, num_part_cierre_cid, cod_event_cierre_cid, contact_cierre_cid, cod_cid_cierre_cid, desc_latico_cierre_cid & " - (" & zone_cierre_cid & ")", zona1_cierre_cid, particion_cierre_cid, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", dato1_cierre_cid, dato2_cierre_cid, Nothing})
                    Else
                        hist_dat_id(New String() {cuenta_cierre_cid, num_part_cierre_cid, cod_event_cierre_cid, contact_cierre_cid, cod_cid_cierre_cid, desc_latico_cierre_cid & " - (" & zone_cierre_cid & ")", zona1_cierre_cid, particion_cierre_cid, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", dato1_cierre_cid, dato2_cierre_cid, Nothing})
                    End If
                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.7 - Pasada Cierre - Cierre_CID - " & cuenta_cierre_cid & " - " & zona1_cierre_cid & " num_part: " & num_part_cierre_cid & " codigo: " & cod_event_cierre_cid & " particion:" & particion_cierre_cid & " descrip: " & desc_latico_cierre_cid)
            End Try
            Try
                ' As on the user path, varios_cierre runs even when writing the history record
                ' threw.
                varios_cierre(cuenta_cierre_cid, num_part_cierre_cid, zona1_cierre_cid, particion_cierre_cid)
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.7 - Varios Cierre - Cierre_CID - " & cuenta_cierre_cid & " - " & zona1_cierre_cid & " num_part: " & num_part_cierre_cid & " codigo: " & cod_event_cierre_cid & " particion:" & particion_cierre_cid & " descrip: " & desc_latico_cierre_cid)
            End Try
        End If
        rs_latico.Close()
        ' The generic notification differs from the user path only in slot 6, which carries the
        ' description and zone.
        array_sms_whats_mail_m7 = {cuenta_cierre_cid, zona1_cierre_cid, particion_cierre_cid, contact_cierre_cid, cod_cid_cierre_cid, cod_event_cierre_cid, desc_latico_cierre_cid & " - (" & zone_cierre_cid & ")", num_part_cierre_cid, zone_cierre_cid, "", "", vars_cierre_m7(0), vars_cierre_m7(1), vars_cierre_m7(2), Nothing}
        thread_sms_whats = New System.Threading.Thread(New System.Threading.ParameterizedThreadStart(AddressOf verifica_group_sms_mail_notify))
        thread_sms_whats.Start(array_sms_whats_mail_m7)
' Both the matched-user path and the generic path arrive here, so rs_us is closed exactly once on
' success.
fin_cierre:
        rs_us.Close()
    Catch ex As Exception
        ' The outer Catch handles failures from the user query, the generic lookup or the thread
        ' start. It closes rs_us only when its State is not closed, and it clears the Filter
        ' first.
        Err.Clear()
        If rs_us IsNot Nothing Then
            If rs_us.State > 0 Then
                rs_us.Filter = ""
                rs_us.Close()
            End If
            rs_us = Nothing
        End If
        errors_log(ex.Message, "Servicio Eventos - Module2.7 -  Cierre_CID - " & cuenta_cierre_cid & " - " & zona1_cierre_cid & " num_part: " & num_part_cierre_cid & " codigo: " & cod_event_cierre_cid & " particion:" & particion_cierre_cid & " descrip: " & desc_latico_cierre_cid)
        ' The event log entry carries only the event code, and the full context goes to errors_log
        ' above.
        eventlog_control.WriteEntry("Module2.7 - Cierre_CID " & cod_event_cierre_cid)
    End Try

End Sub

End Module
