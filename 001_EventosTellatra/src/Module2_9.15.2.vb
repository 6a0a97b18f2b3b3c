' Records a closing event for the account and partition given in the input array, then starts a
' background notification. The usuarios rows for that account and partition are scanned. The first
' row that us_zn1_id accepts together with forma supplies the name label, and the fallback path
' below is skipped. If no row is accepted, the zone description is used as the label instead. A
' row in deshabilita_est for the event type decides whether the record goes to temp_dat_id_m9 or
' to hist_dat_id, and pasada_cierre can replace the area text with a late-closing message. The
' code reads the shared dbs connection and idioma setting, and writes to the thread_sms_whats
' field.
Partial Module Module2_9
    ''' <summary>
    ''' Expects at least 16 elements in a fixed order. Other failures are caught and logged below,
    ''' but the unpacking runs before the Try, so a shorter array throws an index exception straight
    ''' to the caller.
    ''' </summary>
    Private Sub cierre_CID(array_cierre_cid_m9 As Object())

        Dim abierto As Object = array_cierre_cid_m9(0)
        Dim num_part As Object = array_cierre_cid_m9(1)
        Dim prog As Object = array_cierre_cid_m9(2)
        Dim forma As Object = array_cierre_cid_m9(3)
        Dim area As Object = array_cierre_cid_m9(4)
        Dim zona As Object = array_cierre_cid_m9(5)
        Dim zn_descr As Object = array_cierre_cid_m9(6)
        Dim descrip As Object = array_cierre_cid_m9(7)
        Dim particion As Object = array_cierre_cid_m9(8)
        Dim tip_evn As Object = array_cierre_cid_m9(9)
        Dim part_descrip As Object = array_cierre_cid_m9(10)
        Dim tip_mensg As Object = array_cierre_cid_m9(11)
        Dim evento As Object = array_cierre_cid_m9(12)
        Dim protocolo As Object = array_cierre_cid_m9(13)
        Dim proto_mens As Object = array_cierre_cid_m9(14)
        Dim cid_abon_numb As Object = array_cierre_cid_m9(15)

        Dim rs55 As New ADODB.Recordset
        Dim rs11 As ADODB.Recordset
        ' The array has four slots because VB sizes arrays by upper bound. Only the first three
        ' are set to empty strings, and they fill notification slots 11 to 13.
        Dim auto_det_normal(3) As String

        auto_det_normal(0) = ""
        auto_det_normal(1) = ""
        auto_det_normal(2) = ""

        Try

            ' Val returns 0 for an empty or non-numeric value, so a missing forma falls back to
            ' the subscriber number. For example, forma "" and cid_abon_numb 12 make forma 12, and
            ' a user named N is then labelled "N - (12)". And does not short-circuit, so both
            ' sides are always evaluated.
            If Val(forma) = 0 And cid_abon_numb > 0 Then
                forma = cid_abon_numb
            End If

            Dim cmd55 As New ADODB.Command
            cmd55.ActiveConnection = dbs
            cmd55.CommandText = "select * from usuarios where cuenta_mst = ? and num_part = ?"
            ' Concatenating with "" turns a Nothing value into an empty string, so the parameter
            ' is always a string. The query then simply matches no rows instead of failing.
            cmd55.Parameters.Append(cmd55.CreateParameter("cuenta_mst", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, abierto & ""))
            cmd55.Parameters.Append(cmd55.CreateParameter("num_part", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, num_part & ""))
            rs55.Open(cmd55, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            Try

                ' Both conditions gate the whole user search. If proto_mens has three or more
                ' characters, or verifica_evento rejects prog and area, the loop is skipped and
                ' execution drops to the zone-description fallback.
                If Len(proto_mens) < 3 Then
                    If verifica_evento(prog, area) = True Then
                        ' Scans the users until the first one accepted by us_zn1_id. Later
                        ' matching users are never reached, because the accepted branch jumps out
                        ' with GoTo.
                        Do While Not rs55.EOF

                            ' CInt throws if the usr field is not numeric. The inner Catch then
                            ' logs the error, and the fallback path runs for this event.
                            If us_zn1_id(CInt(rs55.Fields("usr").Value.ToString()), forma) = True Then

                                rs11 = New ADODB.Recordset
                                Dim cmd11 As New ADODB.Command
                                cmd11.ActiveConnection = dbs
                                cmd11.CommandText = "select * from deshabilita_est where numero = ?"
                                cmd11.Parameters.Append(cmd11.CreateParameter("numero", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, tip_evn & ""))
                                rs11.Open(cmd11, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                ' EOF means the event type has no row in deshabilita_est. In that
                                ' case the event is written through temp_dat_id_m9, and a matching
                                ' row sends it to hist_dat_id instead.
                                If rs11.EOF Then
                                    Try

                                        ' When pasada_cierre reports true for the account and
                                        ' partition, a fixed late-closing text replaces area in
                                        ' the fourth slot. idioma chooses the language, and any
                                        ' value other than "English" gives the Spanish text.
                                        If pasada_cierre(CStr(abierto), CStr(num_part)) = True Then
                                            If idioma = "English" Then
                                                temp_dat_id_m9({abierto, descrip, particion, "CLOSING TIME PAST", zona, prog & " - (" & part_descrip & ")", rs55.Fields("nombre").Value.ToString() & " - (" & forma & ")", num_part, tip_evn, "C", tip_mensg, evento, protocolo, "", Nothing})
                                            Else
                                                temp_dat_id_m9({abierto, descrip, particion, "CIERRE PASADO DE HORARIO", zona, prog & " - (" & part_descrip & ")", rs55.Fields("nombre").Value.ToString() & " - (" & forma & ")", num_part, tip_evn, "C", tip_mensg, evento, protocolo, "", Nothing})
                                            End If
                                        Else
                                            ' Without a late close, the original area value is
                                            ' passed through unchanged as the description.
                                            temp_dat_id_m9({abierto, descrip, particion, area, zona, prog & " - (" & part_descrip & ")", rs55.Fields("nombre").Value.ToString() & " - (" & forma & ")", num_part, tip_evn, "C", tip_mensg, evento, protocolo, "", Nothing})
                                        End If

                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.9 - Pasada Cierre - Cierre_CID")
                                    End Try
                                    ' varios_cierre sits in its own Try, so it still runs when
                                    ' writing the record failed. A failure in varios_cierre is
                                    ' logged separately.
                                    Try

                                        varios_cierre(abierto, num_part, descrip, particion)

                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.9 - Varios Cierre - Cierre_CID")
                                    End Try
                                Else

                                    Try

                                        If pasada_cierre(CStr(abierto), CStr(num_part)) = True Then
                                            If idioma = "English" Then
                                                ' Time and date are taken from the local clock as
                                                ' "HH:mm:ss" (24-hour) and "dd/MM/yyyy" (day first).
                                                ' The extra text marks the entry as dispatched
                                                ' automatically.
                                                hist_dat_id({abierto, num_part, prog, "CLOSING TIME PAST", zona, rs55.Fields("nombre").Value.ToString() & " - (" & forma & ")", descrip, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", evento, protocolo, Nothing})
                                            Else
                                                hist_dat_id({abierto, num_part, prog, "CIERRE PASADO DE HORARIO", zona, rs55.Fields("nombre").Value.ToString() & " - (" & forma & ")", descrip, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", evento, protocolo, Nothing})
                                            End If
                                        Else
                                            If idioma = "English" Then
                                                hist_dat_id({abierto, num_part, prog, area, zona, rs55.Fields("nombre").Value.ToString() & " - (" & forma & ")", descrip, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", evento, protocolo, Nothing})
                                            Else
                                                hist_dat_id({abierto, num_part, prog, area, zona, rs55.Fields("nombre").Value.ToString() & " - (" & forma & ")", descrip, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", evento, protocolo, Nothing})
                                            End If
                                        End If
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.9 - Pasada Cierre - Cierre_CID")
                                    End Try

                                    Try

                                        varios_cierre(abierto, num_part, descrip, particion)

                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.9 - Varios Cierre - Cierre_CID")
                                    End Try
                                End If

                                ' rs11 must be closed here, because it is reassigned to a new
                                ' Recordset for the fallback query and on each pass.
                                rs11.Close()
                                ' Declared with upper bound 14, so it has 15 slots. Slot 14 is
                                ' never assigned and stays Nothing, and slots 9 and 10 are sent as
                                ' empty strings.
                                Dim datos_notif_sms_mail(14) As String
                                datos_notif_sms_mail(0) = abierto
                                datos_notif_sms_mail(1) = descrip
                                datos_notif_sms_mail(2) = particion
                                datos_notif_sms_mail(3) = area
                                datos_notif_sms_mail(4) = zona
                                datos_notif_sms_mail(5) = prog
                                datos_notif_sms_mail(6) = rs55.Fields("nombre").Value.ToString() & " - (" & forma & ")"
                                datos_notif_sms_mail(7) = num_part
                                datos_notif_sms_mail(8) = forma
                                datos_notif_sms_mail(9) = ""
                                datos_notif_sms_mail(10) = ""
                                datos_notif_sms_mail(11) = auto_det_normal(0)
                                datos_notif_sms_mail(12) = auto_det_normal(1)
                                datos_notif_sms_mail(13) = auto_det_normal(2)

                                ' The notification runs on its own thread, so this method returns
                                ' without waiting for it. The shared thread_sms_whats field is
                                ' overwritten on every call and keeps only the newest thread.
                                thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(datos_notif_sms_mail)

                                ' Skips the fallback, so an event accepted for a user is recorded
                                ' and notified exactly once. The jump lands on the rs55.Close
                                ' inside the outer Try.
                                GoTo cierre_cid_fin
                            End If
                            rs55.MoveNext()
                        Loop
                    End If
                End If

            Catch ex As Exception
                ' After logging, control continues to the fallback below. If the failure happened
                ' after a record was already written for a user, the fallback writes a second one
                ' with the zone description.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - codigo_SIA_CI_m9 - " & abierto & " - " & descrip & " num_part: " & num_part & " codigo: " & prog & " particion:" & particion & " descrip: " & zn_descr)
            End Try

            ' Fallback path, reached when no user was accepted, the gate at the search was false,
            ' or the user block threw. It repeats the same deshabilita_est lookup and the same
            ' choice between the two record writers.
            rs11 = New ADODB.Recordset
            Dim cmd11b As New ADODB.Command
            cmd11b.ActiveConnection = dbs
            cmd11b.CommandText = "select * from deshabilita_est where numero = ?"
            cmd11b.Parameters.Append(cmd11b.CreateParameter("numero", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, tip_evn & ""))
            rs11.Open(cmd11b, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If rs11.EOF = True Then
                Try
                    If pasada_cierre(CStr(abierto), CStr(num_part)) = True Then
                        If idioma = "English" Then
                            ' Here the zone description zn_descr replaces the user name in the
                            ' label, still followed by forma in parentheses.
                            temp_dat_id_m9({abierto, descrip, particion, "CLOSING TIME PAST", zona, prog & " - (" & part_descrip & ")", zn_descr & " - (" & forma & ")", num_part, tip_evn, "C", tip_mensg, evento, protocolo, "", Nothing})
                        Else
                            temp_dat_id_m9({abierto, descrip, particion, "CIERRE PASADO DE HORARIO", zona, prog & " - (" & part_descrip & ")", zn_descr & " - (" & forma & ")", num_part, tip_evn, "C", tip_mensg, evento, protocolo, "", Nothing})
                        End If
                    Else
                        temp_dat_id_m9({abierto, descrip, particion, area, zona, prog & " - (" & part_descrip & ")", zn_descr & " - (" & forma & ")", num_part, tip_evn, "C", tip_mensg, evento, protocolo, "", Nothing})
                    End If
                Catch ex As Exception
                    Err.Clear()
                    ' The log text includes account, partition, code and zone details, so failures
                    ' from different events can be told apart.
                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - Pasada Cierre - Cierre_CID" & " - " & abierto & " - " & descrip & " num_part: " & num_part & " codigo: " & prog & " particion:" & particion & " descrip: " & zn_descr)
                End Try
                Try
                    varios_cierre(abierto, num_part, descrip, particion)
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - Varios Cierre - Cierre_CID" & " - " & abierto & " - " & descrip & " num_part: " & num_part & " codigo: " & prog & " particion:" & particion & " descrip: " & zn_descr)
                End Try
            Else
                Try
                    If pasada_cierre(CStr(abierto), CStr(num_part)) = True Then
                        If idioma = "English" Then
                            ' Same layout as the user branch, with the label built from zn_descr.
                            hist_dat_id({abierto, num_part, prog, "CLOSING TIME PAST", zona, zn_descr & " - (" & forma & ")", descrip, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", evento, protocolo, Nothing})
                        Else
                            hist_dat_id({abierto, num_part, prog, "CIERRE PASADO DE HORARIO", zona, zn_descr & " - (" & forma & ")", descrip, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", evento, protocolo, Nothing})
                        End If
                    Else
                        If idioma = "English" Then
                            hist_dat_id({abierto, num_part, prog, area, zona, zn_descr & " - (" & forma & ")", descrip, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", evento, protocolo, Nothing})
                        Else
                            hist_dat_id({abierto, num_part, prog, area, zona, zn_descr & " - (" & forma & ")", descrip, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", evento, protocolo, Nothing})
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - Pasada Cierre - Cierre_CID" & " - " & abierto & " - " & descrip & " num_part: " & num_part & " codigo: " & prog & " particion:" & particion & " descrip: " & zn_descr)
                End Try
                Try
                    varios_cierre(abierto, num_part, descrip, particion)
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - Varios Cierre - Cierre_CID" & " - " & abierto & " - " & descrip & " num_part: " & num_part & " codigo: " & prog & " particion:" & particion & " descrip: " & zn_descr)
                End Try
            End If

            ' Closes the fallback recordset before the notification is built. The array that
            ' follows mirrors the user-branch array, except for the zn_descr label in slot 6.
            rs11.Close()
            Dim datos_notif_sms_mail1(14) As String
            datos_notif_sms_mail1(0) = abierto
            datos_notif_sms_mail1(1) = descrip
            datos_notif_sms_mail1(2) = particion
            datos_notif_sms_mail1(3) = area
            datos_notif_sms_mail1(4) = zona
            datos_notif_sms_mail1(5) = prog
            datos_notif_sms_mail1(6) = zn_descr & " - (" & forma & ")"
            datos_notif_sms_mail1(7) = num_part
            datos_notif_sms_mail1(8) = forma
            datos_notif_sms_mail1(9) = ""
            datos_notif_sms_mail1(10) = ""
            datos_notif_sms_mail1(11) = auto_det_normal(0)
            datos_notif_sms_mail1(12) = auto_det_normal(1)
            datos_notif_sms_mail1(13) = auto_det_normal(2)

            ' Starts the same notification routine as the user branch, again replacing the shared
            ' thread field.
            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(datos_notif_sms_mail1)

' Both paths meet here, and rs55 is closed exactly once on success.
cierre_cid_fin:
            rs55.Close()

        Catch ex As Exception

            ' Any error not caught inside ends up here, including a failure to open either query.
            Err.Clear()

            If rs55 IsNot Nothing Then
                ' A State above zero means the recordset is still open. Clearing Filter and
                ' closing it releases the cursor before the reference is dropped.
                If rs55.State > 0 Then
                    rs55.Filter = ""
                    rs55.Close()
                End If
                rs55 = Nothing
            End If

            errors_log(ex.Message, "Servicio Eventos - Module2.9 -  Cierre_CID - " & abierto & " - " & descrip & " num_part: " & num_part & " codigo: " & prog & " particion:" & particion & " descrip: " & zn_descr)

            ' Besides the error log, a short entry naming the event code is written to the event
            ' log, so the failure can be seen without the error log.
            eventlog_control.WriteEntry("Module2.9 - Cierre_CID " & prog)

        End Try

    End Sub

End Module
