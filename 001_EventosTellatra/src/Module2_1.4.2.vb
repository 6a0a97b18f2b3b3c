' Handles one GPS event from a tracked tag by looking the tag up in tag_gprs. When the tag has an
' owner name, it checks deshabilita_est for the event's station number to choose between normal
' handling and automatic dispatch. Normal handling queues the event through temp_dat_id_m1 with
' the owner name in the description, then starts a background thread that sends SMS/WhatsApp
' alerts with the coordinates. Automatic dispatch writes the event straight to history through
' hist_dat_id with a note in the configured language. Every query runs on the module-level
' connection dbs, and both recordsets are closed and released on success and on error.
Imports System.ServiceProcess

Partial Module Module2_1

    Private Function baston_gprs(ByVal cuenta_bt_gprs_m1 As String, ByVal nom_cuenta_bt_gprs_m1 As String, ByVal num_part_bt_gprs_m1 As String, ByVal codigo_bt_gprs_m1 As String, ByVal us_zn_bt_gprs_m1 As String, ByVal tag_gprs_m1 As String, ByVal num_est_bt_gprs_m1 As String, ByVal tipo_bt_gprs_m1 As String, ByVal prioridad_bt_gprs_m1 As String, descripcion_bt_gprs_m1 As String, ByVal particion_bt_gprs_m1 As String, ByVal canal_bt_gprs_m1 As String, ByVal procedimiento_bt_gprs_m1 As String, ByVal receptor_bt_gprs_m1 As String, ByVal linea_bt_gprs_m1 As String, ByVal no_busca_zona_bt_gprs_m1 As String, ByVal fecha_g_bt_gprs_m1 As String, hora_g_bt_gprs_m1 As String, longitud_bt_gprs_m1 As String, latitud_bt_gprs_m1 As String) As Boolean
        Dim rs_from_deshabilita_est As ADODB.Recordset = Nothing
        Dim rs_user As ADODB.Recordset = Nothing
        Try

            rs_user = New ADODB.Recordset
            ' Single quotes in the tag are doubled before it is spliced into the SQL, so a tag
            ' such as O'Neil becomes 'O''Neil' and stays inside the string literal.
            rs_user.Open("select * from tag_gprs where  tag_gprs = '" & Replace(tag_gprs_m1, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs_user.EOF <> True Then
                ' With no owner name, the event is queued without a name, as an unknown tag is,
                ' and nothing is alerted or written to history.
                If IsDBNull(rs_user("nombre").Value) = False And rs_user("nombre").Value.ToString <> "" Then
                    'Verificamos que el estado este para ser reportado
                    rs_from_deshabilita_est = New ADODB.Recordset
                    ' Any row for this station number sends the event to automatic dispatch, so an
                    ' empty result (EOF) is the only case that queues the event and sends alerts.
                    rs_from_deshabilita_est.Open("select * from deshabilita_est where numero = '" & Replace(num_est_bt_gprs_m1, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rs_from_deshabilita_est.EOF = True Then

                        ' The queued row puts the channel in parentheses after the code, so code
                        ' E120 on channel 3 becomes "E120 - (3)". The description gets the owner
                        ' name and the user/zone appended.
                        Try
                            ' If queueing fails, the error is logged and the SMS/WhatsApp
                            ' alerts still go out.
                            temp_dat_id_m1(New String() {cuenta_bt_gprs_m1, nom_cuenta_bt_gprs_m1, particion_bt_gprs_m1, tipo_bt_gprs_m1, prioridad_bt_gprs_m1, codigo_bt_gprs_m1 & " - (" & canal_bt_gprs_m1 & ")", descripcion_bt_gprs_m1 & " - " & rs_user("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m1 & ")", num_part_bt_gprs_m1, num_est_bt_gprs_m1, "", procedimiento_bt_gprs_m1, receptor_bt_gprs_m1, linea_bt_gprs_m1, "", Nothing})

                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servidor - Module2.1 - BastronGprs TempId")
                        End Try

                        ' Declaring arreglo(15) gives 16 slots, indexed 0 to 15. Only slots 0 to
                        ' 14 are filled, so slot 15 stays Nothing. The whole array is passed to
                        ' the thread as its single Object argument, so this slot order is the
                        ' layout the alert procedure receives.
                        Dim arreglo(15) As Object
                        arreglo(0) = cuenta_bt_gprs_m1
                        arreglo(1) = num_part_bt_gprs_m1
                        arreglo(2) = nom_cuenta_bt_gprs_m1
                        arreglo(3) = tag_gprs_m1
                        arreglo(4) = longitud_bt_gprs_m1
                        arreglo(5) = latitud_bt_gprs_m1
                        arreglo(6) = fecha_g_bt_gprs_m1
                        arreglo(7) = hora_g_bt_gprs_m1
                        arreglo(8) = tipo_bt_gprs_m1
                        arreglo(9) = prioridad_bt_gprs_m1
                        arreglo(10) = codigo_bt_gprs_m1
                        arreglo(11) = descripcion_bt_gprs_m1
                        arreglo(12) = particion_bt_gprs_m1
                        arreglo(13) = us_zn_bt_gprs_m1
                        arreglo(14) = rs_user("nombre").Value.ToString
                        ' The thread is started but not joined, so this function returns without
                        ' waiting for delivery. thread_sms_whats is a module-level field that each
                        ' call overwrites with the newest thread.
                        thread_sms_whats = New Threading.Thread(AddressOf send_sms_msj_whats_group_gps)
                        thread_sms_whats.Start(arreglo)
                    Else
                        ' Any idioma value other than "English" gets the Spanish dispatch note.
                        ' Both branches stamp the current local time and date.
                        If idioma = "English" Then
                            hist_dat_id(New String() {cuenta_bt_gprs_m1, num_part_bt_gprs_m1, codigo_bt_gprs_m1, tipo_bt_gprs_m1, prioridad_bt_gprs_m1, descripcion_bt_gprs_m1 & " - " & rs_user("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m1 & ")", nom_cuenta_bt_gprs_m1, particion_bt_gprs_m1, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Automatic Dispatch System - No Procedure Selected Event", receptor_bt_gprs_m1, linea_bt_gprs_m1, Nothing})
                        Else
                            hist_dat_id(New String() {cuenta_bt_gprs_m1, num_part_bt_gprs_m1, codigo_bt_gprs_m1, tipo_bt_gprs_m1, prioridad_bt_gprs_m1, descripcion_bt_gprs_m1 & " - " & rs_user("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m1 & ")", nom_cuenta_bt_gprs_m1, particion_bt_gprs_m1, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_bt_gprs_m1, linea_bt_gprs_m1, Nothing})
                        End If

                    End If
                    If Not rs_from_deshabilita_est Is Nothing Then
                        If rs_from_deshabilita_est.State > 0 Then
                            rs_from_deshabilita_est.Close()
                        End If
                        rs_from_deshabilita_est = Nothing
                    End If

                Else
                    Try
                        temp_dat_id_m1(New String() {cuenta_bt_gprs_m1, nom_cuenta_bt_gprs_m1, particion_bt_gprs_m1, tipo_bt_gprs_m1, prioridad_bt_gprs_m1, codigo_bt_gprs_m1 & " - (" & canal_bt_gprs_m1 & ")", descripcion_bt_gprs_m1 & " - (" & us_zn_bt_gprs_m1 & ")", num_part_bt_gprs_m1, num_est_bt_gprs_m1, "", procedimiento_bt_gprs_m1, receptor_bt_gprs_m1, linea_bt_gprs_m1, "", Nothing})
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servidor - Module2.1 - BastronGprs TempId")
                    End Try
                End If
                ' When the owner name is null or empty, deshabilita_est was never opened, so this
                ' check finds Nothing and does nothing.
                If Not rs_from_deshabilita_est Is Nothing Then
                    If rs_from_deshabilita_est.State > 0 Then
                        rs_from_deshabilita_est.Close()
                    End If
                    rs_from_deshabilita_est = Nothing
                End If
            Else
                Try
                    ' With no matching row in tag_gprs, the description carries only the user/zone
                    ' suffix and no alert thread is started.
                    temp_dat_id_m1(New String() {cuenta_bt_gprs_m1, nom_cuenta_bt_gprs_m1, particion_bt_gprs_m1, tipo_bt_gprs_m1, prioridad_bt_gprs_m1, codigo_bt_gprs_m1 & " - (" & canal_bt_gprs_m1 & ")", descripcion_bt_gprs_m1 & " - (" & us_zn_bt_gprs_m1 & ")", num_part_bt_gprs_m1, num_est_bt_gprs_m1, "", procedimiento_bt_gprs_m1, receptor_bt_gprs_m1, linea_bt_gprs_m1, "", Nothing})
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.1 - BastronGprs TempId")
                End Try
            End If

            ' rs_user is closed before the result is set, so a failure while closing lands in the
            ' Catch and the function returns False.
            If Not rs_user Is Nothing Then
                If rs_user.State > 0 Then
                    rs_user.Close()
                End If
                rs_user = Nothing
            End If

            ' The result is True once the event is handled and False after a logged exception.
            baston_gprs = True
        Catch ex As Exception
            Err.Clear()
            ' The log entry carries the account, name, partition, code and description so the
            ' failing event can be identified.
            errors_log(ex.Message, "Servidor - Module2.1 - GRPS Event" & cuenta_bt_gprs_m1 & " - " & nom_cuenta_bt_gprs_m1 & " num_part: " & num_part_bt_gprs_m1 & " codigo: " & codigo_bt_gprs_m1 & " particion:" & particion_bt_gprs_m1 & " descrip: " & descripcion_bt_gprs_m1)
            ' The exception can arrive before or after either recordset is opened. Each one is
            ' therefore closed only if it exists and its State is nonzero, meaning it is still
            ' open.
            If Not rs_from_deshabilita_est Is Nothing Then
                If rs_from_deshabilita_est.State > 0 Then
                    rs_from_deshabilita_est.Close()
                End If
                rs_from_deshabilita_est = Nothing
            End If
            If Not rs_user Is Nothing Then
                If rs_user.State > 0 Then
                    rs_user.Close()
                End If
                rs_user = Nothing
            End If
        End Try
    End Function

End Module
