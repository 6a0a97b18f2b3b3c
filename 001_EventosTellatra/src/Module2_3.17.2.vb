' Handles a closing event for one account and partition. It reads the account's users and finds
' the first one whose zone check passes, then writes a history record, runs the closing extras and
' starts a background notification thread for that user. After that it jumps past the fallback.
' When no user qualifies, or the gating checks fail, the same three steps run with the area label
' in place of the user's name. History text depends on pasada_cierre (a fixed late-closing
' description or the event's own) and on the global idioma. Each stage has its own Try, so a
' failing step is logged and the next one still runs.
Imports System.Threading

Partial Module Module2_3

    ''' <summary>
    ''' Expects at least 14 elements, read by position (0 to 13). The unpacking sits outside any
    ''' Try, so a shorter array throws straight back to the caller.
    ''' </summary>
    Private Sub cierre_NT(array_cierre_NT_m3 As Object())
        Dim codigo_SIA_CI_NT_m3 = array_cierre_NT_m3(0)
        Dim num_part_CI_NT_m3 = array_cierre_NT_m3(1)
        Dim cod_event_CI_NT_m3 = array_cierre_NT_m3(2)
        Dim particion_CI_NT_m3 = array_cierre_NT_m3(3)
        Dim descripcion_CI_NT_m3 = array_cierre_NT_m3(4)
        Dim usuario_CI_NT_m3 = array_cierre_NT_m3(5)
        Dim area_CI_NT_m3 = array_cierre_NT_m3(6)
        Dim zona_CI_NT_m3 = array_cierre_NT_m3(7)
        Dim reg_n1_CI_NT_m3 = array_cierre_NT_m3(8)
        Dim reg_n2_CI_NT_m3 = array_cierre_NT_m3(9)
        Dim temp_var1_CI_NT_m3 = array_cierre_NT_m3(10)
        Dim temp_var2_CI_NT_m3 = array_cierre_NT_m3(11)
        Dim ape_cierre_CI_NT_m3 = array_cierre_NT_m3(12)
        Dim ape_csv_CI_NT_m3 = array_cierre_NT_m3(13)

        Dim rs_sub_CI_NT_m3 As New ADODB.Recordset
        ' ReDim(3) gives four slots, and only the first three are set. Nothing in this method
        ' writes them again, so notification slots 11 to 13 always carry empty strings.
        Dim reg_post_evento() As String
        ReDim reg_post_evento(3)
        reg_post_evento(0) = ""
        reg_post_evento(1) = ""
        reg_post_evento(2) = ""
        Try
            ' A missing partition is replaced by the fallback value. For example, particion "0"
            ' (or "", since Val("") is 0) with ape_csv 2 becomes 2, and labels later read "name -
            ' (2)".
            If Val(particion_CI_NT_m3) = 0 And ape_csv_CI_NT_m3 > 0 Then
                particion_CI_NT_m3 = ape_csv_CI_NT_m3
            End If
            ' Single quotes are doubled before being concatenated into the SQL literals. The
            ' cursor is read-only on the shared connection dbs.
            rs_sub_CI_NT_m3.Open("select * from usuarios where cuenta_mst = '" & Replace(CStr(codigo_SIA_CI_NT_m3), "'", "''") & "' and num_part = '" & Replace(CStr(num_part_CI_NT_m3), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            Try
                ' Only values shorter than three characters (such as "" or "AB") allow the
                ' per-user search; anything longer goes straight to the area-based fallback.
                If Len(ape_cierre_CI_NT_m3) < 3 Then
                    If verifica_evento(cod_event_CI_NT_m3, descripcion_CI_NT_m3) = True Then
                        ' Walks the users in recordset order; the first one passing us_zn1_id wins
                        ' and the loop is left by the jump below.
                        Do While rs_sub_CI_NT_m3.EOF = False
                            If us_zn1_id(rs_sub_CI_NT_m3("usr").Value.ToString(), particion_CI_NT_m3) = True Then
                                Try
                                    ' True replaces the event description with the fixed
                                    ' late-closing text; false keeps descripcion_CI_NT_m3. Both
                                    ' branches use the same automatic-dispatch remark.
                                    If pasada_cierre(codigo_SIA_CI_NT_m3, num_part_CI_NT_m3) = True Then
                                        If idioma = "English" Then
                                            ' The 14-slot history layout is positional. The UTC
                                            ' round trip of Now yields local time again, split
                                            ' into time and date strings, and the last slot is
                                            ' Nothing.
                                            hist_dat_id({codigo_SIA_CI_NT_m3, num_part_CI_NT_m3, cod_event_CI_NT_m3, "CLOSING TIME PAST", usuario_CI_NT_m3, (rs_sub_CI_NT_m3("nombre").Value.ToString() & " - (" & particion_CI_NT_m3 & ")"), zona_CI_NT_m3, reg_n1_CI_NT_m3, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", temp_var1_CI_NT_m3, temp_var2_CI_NT_m3, Nothing})
                                        Else
                                            hist_dat_id({codigo_SIA_CI_NT_m3, num_part_CI_NT_m3, cod_event_CI_NT_m3, "CIERRE PASADO DE HORARIO", usuario_CI_NT_m3, (rs_sub_CI_NT_m3("nombre").Value.ToString() & " - (" & particion_CI_NT_m3 & ")"), zona_CI_NT_m3, reg_n1_CI_NT_m3, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", temp_var1_CI_NT_m3, temp_var2_CI_NT_m3, Nothing})
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id({codigo_SIA_CI_NT_m3, num_part_CI_NT_m3, cod_event_CI_NT_m3, descripcion_CI_NT_m3, usuario_CI_NT_m3, (rs_sub_CI_NT_m3("nombre").Value.ToString() & " - (" & particion_CI_NT_m3 & ")"), zona_CI_NT_m3, reg_n1_CI_NT_m3, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", temp_var1_CI_NT_m3, temp_var2_CI_NT_m3, Nothing})
                                        Else
                                            hist_dat_id({codigo_SIA_CI_NT_m3, num_part_CI_NT_m3, cod_event_CI_NT_m3, descripcion_CI_NT_m3, usuario_CI_NT_m3, (rs_sub_CI_NT_m3("nombre").Value.ToString() & " - (" & particion_CI_NT_m3 & ")"), zona_CI_NT_m3, reg_n1_CI_NT_m3, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", temp_var1_CI_NT_m3, temp_var2_CI_NT_m3, Nothing})
                                        End If
                                    End If
                                Catch ex As Exception
                                    ' A failed history write is only logged, so varios_cierre and
                                    ' the notification still run for this user.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 -  Pasada Cierre  - codigo_SIA_CI_NT_m3 -  " & codigo_SIA_CI_NT_m3 & " - " & zona_CI_NT_m3 & " num_part: " & num_part_CI_NT_m3 & " codigo: " & cod_event_CI_NT_m3 & " particion:" & reg_n1_CI_NT_m3 & " descrip: " & area_CI_NT_m3)
                                End Try
                                Try
                                    ' Runs whatever the history step did, with the same account,
                                    ' partition, zone and group values.
                                    varios_cierre(codigo_SIA_CI_NT_m3, num_part_CI_NT_m3, zona_CI_NT_m3, reg_n1_CI_NT_m3)
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 -  Varios Cierre  - codigo_SIA_CI_NT_m3 -  " & codigo_SIA_CI_NT_m3 & " - " & zona_CI_NT_m3 & " num_part: " & num_part_CI_NT_m3 & " codigo: " & cod_event_CI_NT_m3 & " particion:" & reg_n1_CI_NT_m3 & " descrip: " & area_CI_NT_m3)
                                End Try
                                Dim array_sms_whats_notify_cierre_NT As String()
                                ' ReDim(14) creates 15 slots; slot 14 is never set and stays
                                ' Nothing, and slots 9 and 10 are empty strings.
                                ReDim array_sms_whats_notify_cierre_NT(14)
                                array_sms_whats_notify_cierre_NT(0) = codigo_SIA_CI_NT_m3
                                array_sms_whats_notify_cierre_NT(1) = zona_CI_NT_m3
                                array_sms_whats_notify_cierre_NT(2) = reg_n1_CI_NT_m3
                                array_sms_whats_notify_cierre_NT(3) = descripcion_CI_NT_m3
                                array_sms_whats_notify_cierre_NT(4) = usuario_CI_NT_m3
                                array_sms_whats_notify_cierre_NT(5) = cod_event_CI_NT_m3
                                ' Same label the history record used, user name plus partition,
                                ' e.g. "Office - (2)".
                                array_sms_whats_notify_cierre_NT(6) = (rs_sub_CI_NT_m3("nombre").Value.ToString() & " - (" & particion_CI_NT_m3 & ")")
                                array_sms_whats_notify_cierre_NT(7) = num_part_CI_NT_m3
                                array_sms_whats_notify_cierre_NT(8) = particion_CI_NT_m3
                                array_sms_whats_notify_cierre_NT(9) = ""
                                array_sms_whats_notify_cierre_NT(10) = ""
                                array_sms_whats_notify_cierre_NT(11) = reg_post_evento(0)
                                array_sms_whats_notify_cierre_NT(12) = reg_post_evento(1)
                                array_sms_whats_notify_cierre_NT(13) = reg_post_evento(2)
                                ' A new thread is started for every call and not awaited. The
                                ' shared field is overwritten, so it only ever refers to the most
                                ' recent notification thread.
                                thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(array_sms_whats_notify_cierre_NT)
                                ' Skips the area-based fallback so the event is recorded and
                                ' notified once, landing on the recordset close.
                                GoTo cierre_GoTo
                            End If
                            ' Advanced only for users that fail the zone check; a match leaves
                            ' through the jump above.
                            rs_sub_CI_NT_m3.MoveNext()
                        Loop
                    End If
                End If

            Catch ex As Exception
                ' An exception anywhere in the user search is logged, and control then falls into
                ' the fallback steps below. Those steps still run even if part of the matched-user
                ' branch had already executed before the error.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.3 -  CierreNT - codigo_SIA_CI_NT_m3 -  " & codigo_SIA_CI_NT_m3 & " - " & zona_CI_NT_m3 & " num_part: " & num_part_CI_NT_m3 & " codigo: " & cod_event_CI_NT_m3 & " particion:" & reg_n1_CI_NT_m3 & " descrip: " & area_CI_NT_m3)
            End Try
            ' Fallback path, reached when no user matched, when ape_cierre is three characters or
            ' longer, when verifica_evento returns false, or after a logged error above.
            Try
                If pasada_cierre(codigo_SIA_CI_NT_m3, num_part_CI_NT_m3) = True Then
                    If idioma = "English" Then
                        ' Identical to the per-user record except that the area name replaces the
                        ' user name in the label, e.g. "North - (2)".
                        hist_dat_id({codigo_SIA_CI_NT_m3, num_part_CI_NT_m3, cod_event_CI_NT_m3, "CLOSING TIME PAST", usuario_CI_NT_m3, (area_CI_NT_m3 & " - (" & particion_CI_NT_m3 & ")"), zona_CI_NT_m3, reg_n1_CI_NT_m3, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", temp_var1_CI_NT_m3, temp_var2_CI_NT_m3, Nothing})
                    Else
                        hist_dat_id({codigo_SIA_CI_NT_m3, num_part_CI_NT_m3, cod_event_CI_NT_m3, "CIERRE PASADO DE HORARIO", usuario_CI_NT_m3, (area_CI_NT_m3 & " - (" & particion_CI_NT_m3 & ")"), zona_CI_NT_m3, reg_n1_CI_NT_m3, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", temp_var1_CI_NT_m3, temp_var2_CI_NT_m3, Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id({codigo_SIA_CI_NT_m3, num_part_CI_NT_m3, cod_event_CI_NT_m3, descripcion_CI_NT_m3, usuario_CI_NT_m3, (area_CI_NT_m3 & " - (" & particion_CI_NT_m3 & ")"), zona_CI_NT_m3, reg_n1_CI_NT_m3, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", temp_var1_CI_NT_m3, temp_var2_CI_NT_m3, Nothing})
                    Else
                        hist_dat_id({codigo_SIA_CI_NT_m3, num_part_CI_NT_m3, cod_event_CI_NT_m3, descripcion_CI_NT_m3, usuario_CI_NT_m3, (area_CI_NT_m3 & " - (" & particion_CI_NT_m3 & ")"), zona_CI_NT_m3, reg_n1_CI_NT_m3, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", temp_var1_CI_NT_m3, temp_var2_CI_NT_m3, Nothing})
                    End If
                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.3 -  Pasada Cierre 2 - codigo_SIA_CI_NT_m3 -  " & codigo_SIA_CI_NT_m3 & " - " & zona_CI_NT_m3 & " num_part: " & num_part_CI_NT_m3 & " codigo: " & cod_event_CI_NT_m3 & " particion:" & reg_n1_CI_NT_m3 & " descrip: " & area_CI_NT_m3)
            End Try
            Try
                ' Called again here because the matched-user path, which also calls it, was not
                ' taken.
                varios_cierre(codigo_SIA_CI_NT_m3, num_part_CI_NT_m3, zona_CI_NT_m3, reg_n1_CI_NT_m3)
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.3 -  Varios Cierre 2 - codigo_SIA_CI_NT_m3 -  " & codigo_SIA_CI_NT_m3 & " - " & zona_CI_NT_m3 & " num_part: " & num_part_CI_NT_m3 & " codigo: " & cod_event_CI_NT_m3 & " particion:" & reg_n1_CI_NT_m3 & " descrip: " & area_CI_NT_m3)
            End Try

            Dim array_sms_whats_notify_cierre As String()
            ' Same 15-slot layout as the per-user notification, with the area label in slot 6.
            ReDim array_sms_whats_notify_cierre(14)
            array_sms_whats_notify_cierre(0) = codigo_SIA_CI_NT_m3
            array_sms_whats_notify_cierre(1) = zona_CI_NT_m3
            array_sms_whats_notify_cierre(2) = reg_n1_CI_NT_m3
            array_sms_whats_notify_cierre(3) = descripcion_CI_NT_m3
            array_sms_whats_notify_cierre(4) = usuario_CI_NT_m3
            array_sms_whats_notify_cierre(5) = cod_event_CI_NT_m3
            array_sms_whats_notify_cierre(6) = (area_CI_NT_m3 & " - (" & particion_CI_NT_m3 & ")")
            array_sms_whats_notify_cierre(7) = num_part_CI_NT_m3
            array_sms_whats_notify_cierre(8) = particion_CI_NT_m3
            array_sms_whats_notify_cierre(9) = ""
            array_sms_whats_notify_cierre(10) = ""
            array_sms_whats_notify_cierre(11) = reg_post_evento(0)
            array_sms_whats_notify_cierre(12) = reg_post_evento(1)
            array_sms_whats_notify_cierre(13) = reg_post_evento(2)
            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(array_sms_whats_notify_cierre)
' Both the matched-user jump and the fallback end here, so the recordset is closed on either
' normal path.
cierre_GoTo:
            rs_sub_CI_NT_m3.Close()
        Catch ex As Exception
            Err.Clear()
            ' Cleanup for an error anywhere outside the inner handlers, including the query
            ' itself. The close runs only when State is non-zero, i.e. the recordset was actually
            ' opened, and the Filter is cleared before closing.
            If Not rs_sub_CI_NT_m3 Is Nothing Then
                If rs_sub_CI_NT_m3.State > 0 Then
                    rs_sub_CI_NT_m3.Filter = ""
                    rs_sub_CI_NT_m3.Close()
                End If
                rs_sub_CI_NT_m3 = Nothing
            End If
            ' Logs after the cleanup, so a failure in the log call cannot leave the recordset
            ' open.
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - codigo_SIA_CI_NT_m3 -  " & codigo_SIA_CI_NT_m3 & " - " & zona_CI_NT_m3 & " num_part: " & num_part_CI_NT_m3 & " codigo: " & cod_event_CI_NT_m3 & " particion:" & reg_n1_CI_NT_m3 & " descrip: " & area_CI_NT_m3)
        End Try
    End Sub

End Module
