' Routes one GPRS tag event, read over the shared connection dbs. A tag with a name in tag_gprs
' gets an establishment check in deshabilita_est. If the establishment has no row there, the event
' goes through temp_dat_id_m5 with the tag name added, and a background thread sends a
' notification. If it has a row, the event goes straight to history through hist_dat_id. Unknown
' or nameless tags are queued through temp_dat_id_m5 without a name, and no notification is sent.
Imports System.Runtime.Remoting
Imports Microsoft.Win32
Imports ADODB
Partial Module Module2_5


    ''' <summary>
    ''' All inputs arrive as strings and are passed on or concatenated as they are. The result tells
    ''' the caller whether processing finished without an exception reaching the outer handler.
    ''' </summary>
    Private Function baston_gprs(cuenta_bt_gprs_m5 As String, nom_cuenta_bt_gprs_m5 As String, num_part_bt_gprs_m5 As String,
                              codigo_bt_gprs_m5 As String, us_zn_bt_gprs_m5 As String, tag_gprs_m5 As String,
                              num_est_bt_gprs_m5 As String, tipo_bt_gprs_m5 As String, prioridad_bt_gprs_m5 As String,
                              descripcion_bt_gprs_m5 As String, particion_bt_gprs_m5 As String, canal_bt_gprs_m5 As String,
                              procedimiento_bt_gprs_m5 As String, receptor_bt_gprs_m5 As String, linea_bt_gprs_m5 As String,
                              no_busca_zona_bt_gprs_m5 As String, fecha_g_bt_gprs_m5 As String, hora_g_bt_gprs_m5 As String,
                              longitud_bt_gprs_m5 As String, latitud_bt_gprs_m5 As String) As Boolean

        ' The tag recordset exists from the start so the outer Catch can close it. The
        ' establishment recordset stays Nothing unless the tag has a name.
        Dim rs_tag_gprs_baston_m5 As New ADODB.Recordset
        Dim rs_est_des_baston_m5 As ADODB.Recordset = Nothing
        Try

            ' Single quotes are doubled so the tag stays inside the SQL literal; for example,
            ' O'Neil becomes 'O''Neil'.
            rs_tag_gprs_baston_m5.Open("select * from tag_gprs where  tag_gprs = '" & Replace(tag_gprs_m5, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            ' Only the first matching row is read.
            If rs_tag_gprs_baston_m5.EOF = False Then '---------- existe tag_gprs
                ' If the tag row has a null or empty name, the event is queued without a name,
                ' as an unknown tag is.
                If (Not IsDBNull(rs_tag_gprs_baston_m5("nombre").Value)) And rs_tag_gprs_baston_m5("nombre").Value.ToString <> "" Then
                    rs_est_des_baston_m5 = New ADODB.Recordset
                    ' Any row for this establishment number counts as disabled. The number is
                    ' quote-escaped the same way as the tag.
                    rs_est_des_baston_m5.Open("select * from deshabilita_est where numero = '" & Replace(num_est_bt_gprs_m5, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                    If rs_est_des_baston_m5.EOF Then '---- NO DESHABILITADO ESTABLECIMIENTO
                        ' The code is tagged with its channel and the description with the tag
                        ' name and zone. For example, code 130, channel 2, description Panic, name
                        ' Tag1 and zone 5 give "130 - (2)" and "Panic - Tag1 - (5)".
                        temp_dat_id_m5(cuenta_bt_gprs_m5, nom_cuenta_bt_gprs_m5, particion_bt_gprs_m5, tipo_bt_gprs_m5, prioridad_bt_gprs_m5, codigo_bt_gprs_m5 & " - (" & canal_bt_gprs_m5 & ")", _
                            descripcion_bt_gprs_m5 & " - " & rs_tag_gprs_baston_m5("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m5 & ")", num_part_bt_gprs_m5, num_est_bt_gprs_m5, "", _
                            procedimiento_bt_gprs_m5, receptor_bt_gprs_m5, linea_bt_gprs_m5, "", Nothing)

                        ' An upper bound of 15 makes 16 slots. Indexes 0 to 14 are filled and slot
                        ' 15 stays Nothing, so the receiving method reads fields by these
                        ' positions.
                        Dim gps_sms_respaldo(15) As Object
                        gps_sms_respaldo(0) = cuenta_bt_gprs_m5
                        gps_sms_respaldo(1) = num_part_bt_gprs_m5
                        gps_sms_respaldo(2) = nom_cuenta_bt_gprs_m5
                        gps_sms_respaldo(3) = tag_gprs_m5
                        gps_sms_respaldo(4) = longitud_bt_gprs_m5
                        gps_sms_respaldo(5) = latitud_bt_gprs_m5
                        gps_sms_respaldo(6) = fecha_g_bt_gprs_m5
                        gps_sms_respaldo(7) = hora_g_bt_gprs_m5
                        gps_sms_respaldo(8) = tipo_bt_gprs_m5
                        gps_sms_respaldo(9) = prioridad_bt_gprs_m5
                        gps_sms_respaldo(10) = codigo_bt_gprs_m5
                        gps_sms_respaldo(11) = descripcion_bt_gprs_m5
                        gps_sms_respaldo(12) = particion_bt_gprs_m5
                        gps_sms_respaldo(13) = us_zn_bt_gprs_m5
                        gps_sms_respaldo(14) = rs_tag_gprs_baston_m5("nombre").Value.ToString
                        ' The array is the thread's single argument. The function does not wait
                        ' for the send, and the module-level thread variable is reassigned on each
                        ' call.
                        thread_sms_whats = New System.Threading.Thread(AddressOf send_sms_msj_whats_group_gps)
                        thread_sms_whats.Start(gps_sms_respaldo)
                    Else 'DESHABILITADO ESTABLECIMIENTO
                        ' Any idioma value other than exactly "English" gets the Spanish note.
                        If idioma = "English" Then
                            ' A disabled establishment skips the queue and writes a closed history
                            ' entry instead. That entry carries the current local time and date
                            ' and a note prefixed with hora_mon.
                            hist_dat_id(cuenta_bt_gprs_m5, num_part_bt_gprs_m5, codigo_bt_gprs_m5, tipo_bt_gprs_m5, prioridad_bt_gprs_m5, descripcion_bt_gprs_m5 & " - " & _
                                        rs_tag_gprs_baston_m5("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m5 & ")", nom_cuenta_bt_gprs_m5, particion_bt_gprs_m5, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Automatic Dispatch System - No Procedure Selected Event", receptor_bt_gprs_m5, linea_bt_gprs_m5, Nothing)
                        Else
                            hist_dat_id(cuenta_bt_gprs_m5, num_part_bt_gprs_m5, codigo_bt_gprs_m5, tipo_bt_gprs_m5, prioridad_bt_gprs_m5, descripcion_bt_gprs_m5 & " - " & _
                                       rs_tag_gprs_baston_m5("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m5 & ")", nom_cuenta_bt_gprs_m5, particion_bt_gprs_m5, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_bt_gprs_m5, linea_bt_gprs_m5, Nothing)
                        End If
                    End If

                    ' Close is called only while the recordset is open (State above zero). Setting
                    ' it to Nothing afterwards makes the later check skip it.
                    If Not rs_est_des_baston_m5 Is Nothing Then
                        If rs_est_des_baston_m5.State > 0 Then
                            rs_est_des_baston_m5.Close()
                        End If
                        rs_est_des_baston_m5 = Nothing
                    End If

                Else
                    ' This inner handler logs a failure from the queue call and carries on, so the
                    ' function still returns True. In the named-tag branch, the same failure
                    ' instead reaches the outer handler.
                    Try
                        temp_dat_id_m5(cuenta_bt_gprs_m5, nom_cuenta_bt_gprs_m5, particion_bt_gprs_m5, tipo_bt_gprs_m5, prioridad_bt_gprs_m5, codigo_bt_gprs_m5 & " - (" & canal_bt_gprs_m5 & ")", _
                      descripcion_bt_gprs_m5 & " - (" & us_zn_bt_gprs_m5 & ")", num_part_bt_gprs_m5, num_est_bt_gprs_m5, "", _
                      procedimiento_bt_gprs_m5, receptor_bt_gprs_m5, linea_bt_gprs_m5, "", Nothing)
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servidor - Module2.5 - BastronGprs TempId")
                    End Try
                End If
                If Not rs_est_des_baston_m5 Is Nothing Then
                    If rs_est_des_baston_m5.State > 0 Then
                        rs_est_des_baston_m5.Close()
                    End If
                    rs_est_des_baston_m5 = Nothing
                End If
            Else 'XXXX NO EXISTE TAG_GPRS
                Try
                    ' An unknown tag is queued the same way as a nameless one, and its failures
                    ' are logged and swallowed in the same way.
                    temp_dat_id_m5(cuenta_bt_gprs_m5, nom_cuenta_bt_gprs_m5, particion_bt_gprs_m5, tipo_bt_gprs_m5, prioridad_bt_gprs_m5, codigo_bt_gprs_m5 & " - (" & canal_bt_gprs_m5 & ")", _
                  descripcion_bt_gprs_m5 & " - (" & us_zn_bt_gprs_m5 & ")", num_part_bt_gprs_m5, num_est_bt_gprs_m5, "", _
                  procedimiento_bt_gprs_m5, receptor_bt_gprs_m5, linea_bt_gprs_m5, "", Nothing)
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.5 - BastronGprs TempId")
                End Try
            End If

            ' The tag recordset is closed only if open, before the successful return.
            If Not rs_tag_gprs_baston_m5 Is Nothing Then
                If rs_tag_gprs_baston_m5.State > 0 Then
                    rs_tag_gprs_baston_m5.Close()
                End If
                rs_tag_gprs_baston_m5 = Nothing
            End If


            ' Every path that finishes normally returns True, and an exception caught below
            ' ends with the default False.
            Return True


        Catch ex As Exception
            Err.Clear()
            ' The log entry carries the account, account name, part number, code, partition and
            ' description, so the failed event can be identified.
            errors_log(ex.Message, "Servidor - Module2.5 - GRPS Event" & cuenta_bt_gprs_m5 & " - " & nom_cuenta_bt_gprs_m5 & " num_part: " & num_part_bt_gprs_m5 & " codigo: " & codigo_bt_gprs_m5 & " particion:" & particion_bt_gprs_m5 & " descrip: " & descripcion_bt_gprs_m5)
            ' Both recordsets are closed if still open, because an exception can arrive before the
            ' normal cleanup runs.
            If Not rs_est_des_baston_m5 Is Nothing Then
                If rs_est_des_baston_m5.State > 0 Then rs_est_des_baston_m5.Close()
            End If
            If Not rs_tag_gprs_baston_m5 Is Nothing Then
                If rs_tag_gprs_baston_m5.State > 0 Then rs_tag_gprs_baston_m5.Close()
            End If

        End Try
    End Function

End Module
