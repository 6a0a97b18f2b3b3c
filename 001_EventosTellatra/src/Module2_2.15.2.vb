' Records a closing event for one account partition and triggers follow-up work for it. The caller
' packs the event into a positional Object array, which cierre_CID unpacks. It picks the first
' user of the partition that us_zn1_id accepts for the zone, or falls back to the caller-supplied
' user name. Whether the account has a deshabilita_est row decides where the event goes:
' temp_dat_id_m2 if there is no row, or hist_dat_id with an automatic-dispatch note if there is.
' varios_cierre then runs, and a notification array is handed to verifica_group_sms_mail_notify on
' a new thread.
Imports ADODB
Imports System.IO.Ports
Imports System.Threading
Imports System.Data.SqlClient
Partial Module Module2_2

    ''' <summary>
    ''' Expects array_cierre_cid_m2 to hold at least 16 entries in the fixed order read below. Each
    ''' write, varios_cierre call and failure is handled inside the method, so the caller gets no
    ''' result and sees no exceptions.
    ''' </summary>
    Private Sub cierre_CID(array_cierre_cid_m2 As Object())

        ' Indexes 0 to 15 are positional; swapping the caller's order silently puts values into
        ' the wrong columns of every record built below.
        Dim cuenta_mst_m2 As Object = array_cierre_cid_m2(0)
        Dim num_particion_m2 As Object = array_cierre_cid_m2(1)
        Dim codigo_SIA_CI_m2 As Object = array_cierre_cid_m2(2)
        Dim zona_cid_m2 As Object = array_cierre_cid_m2(3)
        Dim evento_cid_m2 As Object = array_cierre_cid_m2(4)
        Dim descrip_evento_m2 As Object = array_cierre_cid_m2(5)
        Dim nombre_usuario_m2 As Object = array_cierre_cid_m2(6)
        Dim tipo_evento_c As Object = array_cierre_cid_m2(7)
        Dim codigo_id_m2 As Object = array_cierre_cid_m2(8)
        Dim sub_cuenta_m2 As Object = array_cierre_cid_m2(9)
        Dim zona_evento_m2 As Object = array_cierre_cid_m2(10)
        Dim fecha_particion_m2 As Object = array_cierre_cid_m2(11)
        Dim dato_adicional_m2 As Object = array_cierre_cid_m2(12)
        Dim secuencia_msg_m2 As Object = array_cierre_cid_m2(13)
        Dim codigo_verifica_m2 As Object = array_cierre_cid_m2(14)
        ' particiones_m2 is only used as the zone to fall back on when the event carries no zone.
        Dim particiones_m2 As Object = array_cierre_cid_m2(15)

        Dim rs_cierre_CID As New ADODB.Recordset
        Dim rs_deshabilita_CID_m2 As ADODB.Recordset
        ' Declares four slots (0 to 3), but only 0 to 2 are set. They stay empty strings and fill
        ' notification slots 11 to 13.
        Dim cod_dispositivos_cid_m2(3) As String


        cod_dispositivos_cid_m2(0) = ""
        cod_dispositivos_cid_m2(1) = ""
        cod_dispositivos_cid_m2(2) = ""

        Try

            ' Both sides of And are always evaluated. Example: zona "0" (or "") and particiones 3
            ' gives zona 3, so names are labelled "... - (3)". Zona "12" is kept as is.
            If Val(zona_cid_m2) = 0 And particiones_m2 > 0 Then
                zona_cid_m2 = particiones_m2
            End If

            ' Single quotes are doubled before concatenation so a quote in the account or
            ' partition cannot end the SQL literal. The read-only cursor runs on the shared
            ' connection dbs.
            rs_cierre_CID.Open("select * from usuarios where cuenta_mst = '" & Replace(Convert.ToString(cuenta_mst_m2), "'", "''") & "' and num_part = '" & Replace(Convert.ToString(num_particion_m2), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            Try
                'verifica codigo
                If Len(codigo_verifica_m2) < 3 Then

                    ' The user loop only runs when the verification code is shorter than 3
                    ' characters and verifica_evento accepts the code/event pair. For example,
                    ' "AB" passes and "ABC" goes straight to the fallback path below.
                    If verifica_evento(codigo_SIA_CI_m2, evento_cid_m2) = True Then

                        ' Users are scanned in recordset order, and only the first one matched by
                        ' us_zn1_id is used.
                        While Not rs_cierre_CID.EOF

                            ' CInt on a non-numeric usr value throws. That lands in the catch
                            ' below, so processing continues on the fallback path.
                            If us_zn1_id(CInt(rs_cierre_CID.Fields("usr").Value.ToString), zona_cid_m2) = True Then

                                rs_deshabilita_CID_m2 = New ADODB.Recordset

                                ' The deshabilita_est lookup is keyed by sub_cuenta, not by user,
                                ' so its result is the same for whichever user matched.
                                rs_deshabilita_CID_m2.Open("select * from deshabilita_est where numero = '" & Replace(Convert.ToString(sub_cuenta_m2), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                                'stop execution of user
                                If rs_deshabilita_CID_m2.EOF = True Then

                                    ' No deshabilita_est row: the event goes to temp_dat_id_m2
                                    ' with the fixed "C" marker in slot 9. Each failure here is
                                    ' logged, and varios_cierre still runs.
                                    Try
                                        'insert event into datos id supervision estado
                                        If pasada_cierre(cuenta_mst_m2, num_particion_m2) = True Then
                                            ' Language only changes the text when pasada_cierre
                                            ' reports the closing as past its time. Otherwise the
                                            ' raw event text is stored untranslated.
                                            If idioma = "English" Then
                                                temp_dat_id_m2(New String() {cuenta_mst_m2, tipo_evento_c, codigo_id_m2, "CLOSING TIME PAST", descrip_evento_m2, codigo_SIA_CI_m2 & " - (" & zona_evento_m2 & ")", rs_cierre_CID.Fields("nombre").Value.ToString & " - (" & zona_cid_m2 & ")", num_particion_m2, sub_cuenta_m2, "C", fecha_particion_m2, dato_adicional_m2, secuencia_msg_m2, "", Nothing})
                                            Else
                                                temp_dat_id_m2(New String() {cuenta_mst_m2, tipo_evento_c, codigo_id_m2, "CIERRE PASADO DE HORARIO", descrip_evento_m2, codigo_SIA_CI_m2 & " - (" & zona_evento_m2 & ")", rs_cierre_CID.Fields("nombre").Value.ToString & " - (" & zona_cid_m2 & ")", num_particion_m2, sub_cuenta_m2, "C", fecha_particion_m2, dato_adicional_m2, secuencia_msg_m2, "", Nothing})
                                            End If
                                        Else
                                            temp_dat_id_m2(New String() {cuenta_mst_m2, tipo_evento_c, codigo_id_m2, evento_cid_m2, descrip_evento_m2, codigo_SIA_CI_m2 & " - (" & zona_evento_m2 & ")", rs_cierre_CID.Fields("nombre").Value.ToString & " - (" & zona_cid_m2 & ")", num_particion_m2, sub_cuenta_m2, "C", fecha_particion_m2, dato_adicional_m2, secuencia_msg_m2, "", Nothing})
                                        End If
                                    Catch ex As Exception
                                        ' Err.Clear resets the legacy Err object so a stale error
                                        ' does not leak into later code that checks it.
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.2 - Pasada Cierre - Cierre_CID")
                                    End Try

                                    ' varios_cierre runs whichever destination the event took. Its
                                    ' own Try keeps its failure from skipping the notification.
                                    Try
                                        'verifica grupo envio mensaje
                                        varios_cierre(cuenta_mst_m2, num_particion_m2, tipo_evento_c, codigo_id_m2)
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.2 - Varios Cierre - Cierre_CID")
                                    End Try

                                Else

                                    ' A deshabilita_est row exists: the event is written straight
                                    ' to history through hist_dat_id, with an automatic-dispatch
                                    ' note instead of the "C" marker.
                                    Try
                                        If pasada_cierre(cuenta_mst_m2, num_particion_m2) = True Then
                                            If idioma = "English" Then
                                                ' Converting to UTC and back yields local time. Time
                                                ' and date are formatted from two separate Now()
                                                ' calls as "HH:mm:ss" and "dd/MM/yyyy".
                                                hist_dat_id(New String() {cuenta_mst_m2, num_particion_m2, codigo_SIA_CI_m2, "CLOSING TIME PAST", descrip_evento_m2, rs_cierre_CID.Fields("nombre").Value.ToString & " - (" & zona_cid_m2 & ")", tipo_evento_c, codigo_id_m2, Format(Now().ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now().ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", dato_adicional_m2, secuencia_msg_m2, Nothing})
                                            Else
                                                hist_dat_id(New String() {cuenta_mst_m2, num_particion_m2, codigo_SIA_CI_m2, "CIERRE PASADO DE HORARIO", descrip_evento_m2, rs_cierre_CID.Fields("nombre").Value.ToString & " - (" & zona_cid_m2 & ")", tipo_evento_c, codigo_id_m2, Format(Now().ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now().ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", dato_adicional_m2, secuencia_msg_m2, Nothing})
                                            End If
                                        Else
                                            If idioma = "English" Then
                                                hist_dat_id(New String() {cuenta_mst_m2, num_particion_m2, codigo_SIA_CI_m2, evento_cid_m2, descrip_evento_m2, rs_cierre_CID.Fields("nombre").Value.ToString & " - (" & zona_cid_m2 & ")", tipo_evento_c, codigo_id_m2, Format(Now().ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now().ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", dato_adicional_m2, secuencia_msg_m2, Nothing})
                                            Else
                                                hist_dat_id(New String() {cuenta_mst_m2, num_particion_m2, codigo_SIA_CI_m2, evento_cid_m2, descrip_evento_m2, rs_cierre_CID.Fields("nombre").Value.ToString & " - (" & zona_cid_m2 & ")", tipo_evento_c, codigo_id_m2, Format(Now().ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now().ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", dato_adicional_m2, secuencia_msg_m2, Nothing})
                                            End If
                                        End If
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.2 - Pasada Cierre - Cierre_CID")
                                    End Try

                                    Try
                                        'verifica grupo envio mensaje
                                        varios_cierre(cuenta_mst_m2, num_particion_m2, tipo_evento_c, codigo_id_m2)
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.2 - Varios Cierre - Cierre_CID")
                                    End Try

                                End If

                                ' Closed before the notification is built; the user recordset
                                ' stays open because its nombre field is read next.
                                rs_deshabilita_CID_m2.Close()

                                ' Fifteen slots (0 to 14). Slots 9 and 10 are empty strings, 11 to
                                ' 13 are the empty device codes, and slot 14 is left Nothing.
                                Dim array_notifica_usr_m2(14) As String
                                array_notifica_usr_m2(0) = cuenta_mst_m2
                                array_notifica_usr_m2(1) = tipo_evento_c
                                array_notifica_usr_m2(2) = codigo_id_m2
                                array_notifica_usr_m2(3) = evento_cid_m2
                                array_notifica_usr_m2(4) = descrip_evento_m2
                                array_notifica_usr_m2(5) = codigo_SIA_CI_m2
                                ' The user name gets the effective zone appended; for example,
                                ' nombre "Office" with zona 3 becomes "Office - (3)".
                                array_notifica_usr_m2(6) = rs_cierre_CID.Fields("nombre").Value.ToString & " - (" & zona_cid_m2 & ")"
                                array_notifica_usr_m2(7) = num_particion_m2
                                array_notifica_usr_m2(8) = zona_cid_m2
                                array_notifica_usr_m2(9) = ""
                                array_notifica_usr_m2(10) = ""
                                array_notifica_usr_m2(11) = cod_dispositivos_cid_m2(0)
                                array_notifica_usr_m2(12) = cod_dispositivos_cid_m2(1)
                                array_notifica_usr_m2(13) = cod_dispositivos_cid_m2(2)
                                ' thread_sms_whats is a module-level field overwritten on every
                                ' call. The notification runs concurrently with the caller, and
                                ' each call passes its own fresh array.
                                thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(array_notifica_usr_m2)
                                ' Jumping to cont_opening skips the fallback path, so a matched
                                ' user produces exactly one record and one notification per call.
                                GoTo cont_opening

                            End If
                            rs_cierre_CID.MoveNext()

                        End While

                    End If
                End If
            Catch ex As Exception
                ' Any error inside the user path is logged and swallowed, and execution continues
                ' into the fallback path below.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - codigo_SIA_CI_m2 - " & cuenta_mst_m2 & " - " & tipo_evento_c & " num_part: " & num_particion_m2 & " codigo: " & codigo_SIA_CI_m2 & " particion:" & codigo_id_m2 & " descrip: " & nombre_usuario_m2)
            End Try

            ' Fallback path: reached when the verification code is too long, verifica_evento
            ' rejects the event, no user matched, or the user path threw. The caller's
            ' nombre_usuario_m2 replaces the database name.
            rs_deshabilita_CID_m2 = New ADODB.Recordset

            rs_deshabilita_CID_m2.Open("select * from deshabilita_est where numero = '" & Replace(Convert.ToString(sub_cuenta_m2), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            'stop execution of user
            If rs_deshabilita_CID_m2.EOF = True Then


                ' Same branching as the user path: pasada_cierre chooses the translated "closing
                ' past time" text or the raw event. The record carries the "C" marker.
                Try
                    'insert event into datos id supervision estado
                    If pasada_cierre(cuenta_mst_m2, num_particion_m2) = True Then
                        If idioma = "English" Then
                            temp_dat_id_m2(New String() {cuenta_mst_m2, tipo_evento_c, codigo_id_m2, "CLOSING TIME PAST", descrip_evento_m2, codigo_SIA_CI_m2 & " - (" & zona_evento_m2 & ")", nombre_usuario_m2 & " - (" & zona_cid_m2 & ")", num_particion_m2, sub_cuenta_m2, "C", fecha_particion_m2, dato_adicional_m2, secuencia_msg_m2, "", Nothing})
                        Else
                            temp_dat_id_m2(New String() {cuenta_mst_m2, tipo_evento_c, codigo_id_m2, "CIERRE PASADO DE HORARIO", descrip_evento_m2, codigo_SIA_CI_m2 & " - (" & zona_evento_m2 & ")", nombre_usuario_m2 & " - (" & zona_cid_m2 & ")", num_particion_m2, sub_cuenta_m2, "C", fecha_particion_m2, dato_adicional_m2, secuencia_msg_m2, "", Nothing})
                        End If
                    Else
                        temp_dat_id_m2(New String() {cuenta_mst_m2, tipo_evento_c, codigo_id_m2, evento_cid_m2, descrip_evento_m2, codigo_SIA_CI_m2 & " - (" & zona_evento_m2 & ")", nombre_usuario_m2 & " - (" & zona_cid_m2 & ")", num_particion_m2, sub_cuenta_m2, "C", fecha_particion_m2, dato_adicional_m2, secuencia_msg_m2, "", Nothing})
                    End If
                Catch ex As Exception
                    Err.Clear()
                    ' The log context includes account, event type, partition and code, so a
                    ' failure can be matched to its event.
                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Pasada Cierre - Cierre_CID - " & cuenta_mst_m2 & " - " & tipo_evento_c & " num_part: " & num_particion_m2 & " codigo: " & codigo_SIA_CI_m2 & " particion:" & codigo_id_m2 & " descrip: " & nombre_usuario_m2)
                End Try

                Try
                    'verifica grupo envio mensaje
                    varios_cierre(cuenta_mst_m2, num_particion_m2, tipo_evento_c, codigo_id_m2)
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Varios Cierre - Cierre_CID - " & cuenta_mst_m2 & " - " & tipo_evento_c & " num_part: " & num_particion_m2 & " codigo: " & codigo_SIA_CI_m2 & " particion:" & codigo_id_m2 & " descrip: " & nombre_usuario_m2)
                End Try
                ' Skips the history write so the event is recorded only once, then rejoins at
                ' end_variables for cleanup and notification.
                GoTo end_variables
            End If

            ' Reached only when deshabilita_est has a row for sub_cuenta. The event is recorded in
            ' history with the dispatch note in the configured language.
            Try
                'insert event into datos id supervision estado
                If pasada_cierre(cuenta_mst_m2, num_particion_m2) = True Then
                    If idioma = "English" Then
                        hist_dat_id(New String() {cuenta_mst_m2, num_particion_m2, codigo_SIA_CI_m2, "CLOSING TIME PAST", descrip_evento_m2, nombre_usuario_m2 & " - (" & zona_cid_m2 & ")", tipo_evento_c, codigo_id_m2, Format(Now().ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now().ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", dato_adicional_m2, secuencia_msg_m2, Nothing})
                    Else
                        hist_dat_id(New String() {cuenta_mst_m2, num_particion_m2, codigo_SIA_CI_m2, "CIERRE PASADO DE HORARIO", descrip_evento_m2, nombre_usuario_m2 & " - (" & zona_cid_m2 & ")", tipo_evento_c, codigo_id_m2, Format(Now().ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now().ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", dato_adicional_m2, secuencia_msg_m2, Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id(New String() {cuenta_mst_m2, num_particion_m2, codigo_SIA_CI_m2, evento_cid_m2, descrip_evento_m2, nombre_usuario_m2 & " - (" & zona_cid_m2 & ")", tipo_evento_c, codigo_id_m2, Format(Now().ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now().ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", dato_adicional_m2, secuencia_msg_m2, Nothing})
                    Else
                        hist_dat_id(New String() {cuenta_mst_m2, num_particion_m2, codigo_SIA_CI_m2, evento_cid_m2, descrip_evento_m2, nombre_usuario_m2 & " - (" & zona_cid_m2 & ")", tipo_evento_c, codigo_id_m2, Format(Now().ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now().ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", dato_adicional_m2, secuencia_msg_m2, Nothing})
                    End If
                End If

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - Pasada Cierre - Cierre_CID - " & cuenta_mst_m2 & " - " & tipo_evento_c & " num_part: " & num_particion_m2 & " codigo: " & codigo_SIA_CI_m2 & " particion:" & codigo_id_m2 & " descrip: " & nombre_usuario_m2)
            End Try

            ' As in the user path, varios_cierre is called after the record is written and is
            ' isolated by its own Try.
            Try
                'verifica grupo envio mensaje
                varios_cierre(cuenta_mst_m2, num_particion_m2, tipo_evento_c, codigo_id_m2)
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - Varios Cierre - Cierre_CID - " & cuenta_mst_m2 & " - " & tipo_evento_c & " num_part: " & num_particion_m2 & " codigo: " & codigo_SIA_CI_m2 & " particion:" & codigo_id_m2 & " descrip: " & nombre_usuario_m2)
            End Try
' Both fallback branches converge here; the recordset opened just above is always open at this
' point.
end_variables:
            rs_deshabilita_CID_m2.Close()

            ' Same slot layout as the user-path notification, but slot 6 uses the caller-supplied
            ' name with the zone appended.
            Dim array_notifica_m2(14) As String
            array_notifica_m2(0) = cuenta_mst_m2
            array_notifica_m2(1) = tipo_evento_c
            array_notifica_m2(2) = codigo_id_m2
            array_notifica_m2(3) = evento_cid_m2
            array_notifica_m2(4) = descrip_evento_m2
            array_notifica_m2(5) = codigo_SIA_CI_m2
            array_notifica_m2(6) = nombre_usuario_m2 & " - (" & zona_cid_m2 & ")"
            array_notifica_m2(7) = num_particion_m2
            array_notifica_m2(8) = zona_cid_m2
            array_notifica_m2(9) = ""
            array_notifica_m2(10) = ""
            array_notifica_m2(11) = cod_dispositivos_cid_m2(0)
            array_notifica_m2(12) = cod_dispositivos_cid_m2(1)
            array_notifica_m2(13) = cod_dispositivos_cid_m2(2)
            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(array_notifica_m2)

' Both the user path (through the GoTo) and the fallback path end here, closing the user recordset
' on normal exit.
cont_opening:
            rs_cierre_CID.Close()

        Catch ex As Exception
            ' Outer catch handles errors outside the inner Try blocks, such as a failed query
            ' open. It closes the user recordset only if it is still open (State > 0), clearing
            ' any Filter first.
            Err.Clear()
            If rs_cierre_CID IsNot Nothing Then
                If rs_cierre_CID.State > 0 Then
                    rs_cierre_CID.Filter = ""
                    rs_cierre_CID.Close()
                End If
                rs_cierre_CID = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.2 -  Cierre_CID - " & cuenta_mst_m2 & " - " & tipo_evento_c & " num_part: " & num_particion_m2 & " codigo: " & codigo_SIA_CI_m2 & " particion:" & codigo_id_m2 & " descrip: " & nombre_usuario_m2)
            ' Besides the error log, the event code is written to the event log so failures of
            ' this method are visible there as well.
            eventlog_control.WriteEntry("Module2.2 - Cierre_CID " & codigo_SIA_CI_m2)
        End Try

    End Sub

End Module
