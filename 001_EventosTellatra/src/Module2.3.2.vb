' Handles one GPRS event tied to a tag by checking the tag against tag_gprs and the station number
' against deshabilita_est, both read through the shared dbs connection. A named tag whose station
' has no deshabilita_est row is queued through temp_dat_id_m0, and a background notification
' thread is started. A named tag whose station does have a row is not queued; the event goes to
' history through hist_dat_id_m0 with an automatic-dispatch note in the language set by idioma. A
' tag that is unknown or has no name is queued without a name. Every recordset opened here is
' closed again on both the normal path and the error path.
Partial Module Module2

    Private Function baston_gprs(ByVal cuenta_bt_gprs_m0 As String, ByVal nom_cuenta_bt_gprs_m0 As String, ByVal num_part_bt_gprs_m0 As String, ByVal codigo_bt_gprs_m0 As String, ByVal us_zn_bt_gprs_m0 As String, ByVal tag_gprs_m0 As String, ByVal num_est_bt_gprs_m0 As String, ByVal tipo_bt_gprs_m0 As String, ByVal prioridad_bt_gprs_m0 As String, ByVal descripcion_bt_gprs_m0 As String, ByVal particion_bt_gprs_m0 As String, ByVal canal_bt_gprs_m0 As String, ByVal procedimiento_bt_gprs_m0 As String, ByVal receptor_bt_gprs_m0 As String, ByVal linea_bt_gprs_m0 As String, ByVal no_busca_zona_bt_gprs_m0 As String, ByVal fecha_g_bt_gprs_m0 As String, ByVal hora_g_bt_gprs_m0 As String, ByVal longitud_bt_gprs_m0 As String, ByVal latitud_bt_gprs_m0 As String) As Boolean
        Dim rst_est_desh_td_m0 As ADODB.Recordset
        Dim rst_tag_gprs_vald_s As ADODB.Recordset = Nothing
        Try
            rst_tag_gprs_vald_s = New ADODB.Recordset
            ' Single quotes in the tag are doubled so the value stays inside the SQL string
            ' literal. Only EOF and the nombre column of the first row are read afterwards.
            rst_tag_gprs_vald_s.Open("select * from tag_gprs where  tag_gprs = '" & Replace(tag_gprs_m0, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rst_tag_gprs_vald_s.EOF = False Then
                ' A tag row with a null or empty nombre is queued without a name, as an unknown
                ' tag is, and nothing is sent or written to history.
                If IsDBNull(rst_tag_gprs_vald_s!nombre.Value) = False And rst_tag_gprs_vald_s!nombre.Value.ToString <> "" Then
                    rst_est_desh_td_m0 = New ADODB.Recordset
                    ' The station number is quoted the same way. The mere presence of a row
                    ' decides the branch, and no column of it is read.
                    rst_est_desh_td_m0.Open("select * from deshabilita_est where numero = '" & Replace(num_est_bt_gprs_m0, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rst_est_desh_td_m0.EOF = True Then
                        ' The code and channel are joined as "code - (channel)", so code E130 on
                        ' channel 2 becomes "E130 - (2)". The description is built as "description
                        ' - tag name - (user/zone)".
                        temp_dat_id_m0(cuenta_bt_gprs_m0, nom_cuenta_bt_gprs_m0, particion_bt_gprs_m0, tipo_bt_gprs_m0, prioridad_bt_gprs_m0, codigo_bt_gprs_m0 & " - (" & canal_bt_gprs_m0 & ")", descripcion_bt_gprs_m0 & " - " & rst_tag_gprs_vald_s!nombre.Value.ToString & " - (" & us_zn_bt_gprs_m0 & ")", num_part_bt_gprs_m0, num_est_bt_gprs_m0, "", procedimiento_bt_gprs_m0, receptor_bt_gprs_m0, linea_bt_gprs_m0, "",)
                        'Whatsapp-Email-SMS
                        Dim param(15) As Object
                        param(0) = cuenta_bt_gprs_m0
                        param(1) = num_part_bt_gprs_m0
                        param(2) = nom_cuenta_bt_gprs_m0
                        param(3) = tag_gprs_m0
                        param(4) = longitud_bt_gprs_m0
                        param(5) = latitud_bt_gprs_m0
                        param(6) = fecha_g_bt_gprs_m0
                        param(7) = hora_g_bt_gprs_m0
                        param(8) = tipo_bt_gprs_m0
                        param(9) = prioridad_bt_gprs_m0
                        param(10) = codigo_bt_gprs_m0
                        param(11) = descripcion_bt_gprs_m0
                        param(12) = particion_bt_gprs_m0
                        param(13) = us_zn_bt_gprs_m0
                        param(14) = rst_tag_gprs_vald_s!nombre.Value.ToString
                        ' The thread reference is kept in a shared field that each call
                        ' overwrites. The function does not wait for the thread, so notifications
                        ' run alongside the rest of this method and later events.
                        thread_sms_whats = New Threading.Thread(AddressOf send_sms_msj_whats_group_gps)
                        thread_sms_whats.Start(param)

                    Else

                        ' Both branches write the same history row and differ only in the note
                        ' text. Now.ToUniversalTime.ToLocalTime gives local time again, which is
                        ' formatted as HH:mm:ss and dd/MM/yyyy. The note is prefixed with
                        ' hora_mon.
                        If idioma = "English" Then
                            Call hist_dat_id_m0(cuenta_bt_gprs_m0, num_part_bt_gprs_m0, codigo_bt_gprs_m0, tipo_bt_gprs_m0, prioridad_bt_gprs_m0, descripcion_bt_gprs_m0 & " - " & rst_tag_gprs_vald_s!nombre.Value.ToString & " - (" & us_zn_bt_gprs_m0 & ")", nom_cuenta_bt_gprs_m0, particion_bt_gprs_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Automatic Dispatch System - No Procedure Selected Event", receptor_bt_gprs_m0, linea_bt_gprs_m0,)
                        Else
                            Call hist_dat_id_m0(cuenta_bt_gprs_m0, num_part_bt_gprs_m0, codigo_bt_gprs_m0, tipo_bt_gprs_m0, prioridad_bt_gprs_m0, descripcion_bt_gprs_m0 & " - " & rst_tag_gprs_vald_s!nombre.Value.ToString & " - (" & us_zn_bt_gprs_m0 & ")", nom_cuenta_bt_gprs_m0, particion_bt_gprs_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_bt_gprs_m0, linea_bt_gprs_m0, )
                        End If

                    End If
                    ' State above zero means the recordset is open, so Close is only called on an
                    ' open recordset. Setting the variable to Nothing makes the later checks skip
                    ' it.
                    If rst_est_desh_td_m0 Is Nothing = False Then
                        If rst_est_desh_td_m0.State > 0 Then
                            rst_est_desh_td_m0.Close()
                        End If
                        rst_est_desh_td_m0 = Nothing
                    End If
                Else
                    ' The inner Try logs a queuing failure under its own label and keeps it from
                    ' reaching the outer handler. The recordsets are still closed and the function
                    ' still returns True.
                    Try
                        Call temp_dat_id_m0(cuenta_bt_gprs_m0, nom_cuenta_bt_gprs_m0, particion_bt_gprs_m0, tipo_bt_gprs_m0, prioridad_bt_gprs_m0, codigo_bt_gprs_m0 & " - (" & canal_bt_gprs_m0 & ")", descripcion_bt_gprs_m0 & " - (" & us_zn_bt_gprs_m0 & ")", num_part_bt_gprs_m0, num_est_bt_gprs_m0, "", procedimiento_bt_gprs_m0, receptor_bt_gprs_m0, linea_bt_gprs_m0, "", Nothing)
                    Catch ex As Exception
                        Err.Clear()
                        Call errors_log(ex.Message, "Servidor - Module2.0 - BastronGprs TempId")
                    End Try
                End If
                ' In the unnamed-tag branch the station recordset was never opened, so this check
                ' only matters when the branch above did not already release it.
                If rst_est_desh_td_m0 Is Nothing = False Then
                    If rst_est_desh_td_m0.State > 0 Then
                        rst_est_desh_td_m0.Close()
                    End If
                    rst_est_desh_td_m0 = Nothing
                End If
            Else
                ' An unknown tag is queued the same way as an unnamed one. No station lookup,
                ' history row or notification happens.
                Try
                    Call temp_dat_id_m0(cuenta_bt_gprs_m0, nom_cuenta_bt_gprs_m0, particion_bt_gprs_m0, tipo_bt_gprs_m0, prioridad_bt_gprs_m0, codigo_bt_gprs_m0 & " - (" & canal_bt_gprs_m0 & ")", descripcion_bt_gprs_m0 & " - (" & us_zn_bt_gprs_m0 & ")", num_part_bt_gprs_m0, num_est_bt_gprs_m0, "", procedimiento_bt_gprs_m0, receptor_bt_gprs_m0, linea_bt_gprs_m0, "",)
                Catch ex As Exception
                    Err.Clear()
                    Call errors_log(ex.Message, "Servidor - Module2.0 - BastronGprs TempId")
                End Try

            End If
            ' The tag recordset is released last because its nombre value is read in every branch
            ' above.
            If rst_tag_gprs_vald_s Is Nothing = False Then
                If rst_tag_gprs_vald_s.State > 0 Then
                    rst_tag_gprs_vald_s.Close()
                End If
                rst_tag_gprs_vald_s = Nothing
            End If
            ' The result is True once the event is handled and False after a caught exception.
            Return True
        Catch ex As Exception
            ' The log text adds the account, name, part number, code, partition and description so
            ' the failing event can be identified. Either recordset may be open or Nothing at this
            ' point, depending on where the exception was raised.
            Err.Clear()
            Call errors_log(ex.Message, "Servidor - Module2.0 - GRPS Event" & cuenta_bt_gprs_m0 & " - " & nom_cuenta_bt_gprs_m0 & " num_part: " & num_part_bt_gprs_m0 & " codigo: " & codigo_bt_gprs_m0 & " particion:" & particion_bt_gprs_m0 & " descrip: " & descripcion_bt_gprs_m0)
            If rst_est_desh_td_m0 Is Nothing = False Then
                If rst_est_desh_td_m0.State > 0 Then
                    rst_est_desh_td_m0.Close()
                End If
                rst_est_desh_td_m0 = Nothing
            End If
            If rst_tag_gprs_vald_s Is Nothing = False Then
                If rst_tag_gprs_vald_s.State > 0 Then
                    rst_tag_gprs_vald_s.Close()
                End If
                rst_tag_gprs_vald_s = Nothing
            End If
        End Try
    End Function

End Module
