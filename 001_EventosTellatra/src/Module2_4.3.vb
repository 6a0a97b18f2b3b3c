Imports ADODB
Partial Module Module2_4
    ''' <summary>
    ''' Handles one GPS alarm from a tracking tag by looking up the tag row in tag_gprs. A named tag
    ''' at a station absent from deshabilita_est is queued through array_temp_dat_id_m4 and also
    ''' sent to a background message thread. A named tag at a listed station is written straight to
    ''' history through hid_dat_id as automatically dispatched. An unknown tag is still queued,
    ''' without an owner name or message. The shared thread field holds only the latest sender
    ''' thread, since each call overwrites it.
    ''' </summary>
    Dim thread_sms_whats As System.Threading.Thread
#Region "eventos"

    ''' <summary>
    ''' The normal path returns True, and the Catch path never assigns a result, so it returns the
    ''' Boolean default False.
    ''' </summary>
    Private Function baston_gprs(cuenta_bt_gprs_m4 As String, nom_cuenta_bt_gprs_m4 As String, num_part_bt_gprs_m4 As String, codigo_bt_gprs_m4 As String, us_zn_bt_gprs_m4 As String, tag_gprs_m4 As String, num_est_bt_gprs_m4 As String, tipo_bt_gprs_m4 As String, prioridad_bt_gprs_m4 As String, descripcion_bt_gprs_m4 As String, particion_bt_gprs_m4 As String, canal_bt_gprs_m4 As String, procedimiento_bt_gprs_m4 As String, receptor_bt_gprs_m4 As String, linea_bt_gprs_m4 As String, no_busca_zona_bt_gprs_m4 As String, fecha_g_bt_gprs_m4 As String, hora_g_bt_gprs_m4 As String, longitud_bt_gprs_m4 As String, latitud_bt_gprs_m4 As String) As Boolean
        Dim rec_tagp_gprs As Recordset = Nothing
        Dim rec_desd_gprs_update As Recordset = Nothing
        Try

            rec_tagp_gprs = New Recordset
            ' Doubling single quotes keeps a tag value inside the SQL literal, so O'Neil becomes
            ' 'O''Neil'.
            rec_tagp_gprs.Open("select * from tag_gprs where  tag = '" & Replace(tag_gprs_m4, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If rec_tagp_gprs.EOF = False Then
                ' A known tag whose nombre is null or empty is queued without a name, as an
                ' unknown tag is.
                If IsDBNull(rec_tagp_gprs.Fields("nombre").Value) = False And rec_tagp_gprs.Fields("nombre").Value.ToString <> "" Then


                    rec_desd_gprs_update = New Recordset
                    rec_desd_gprs_update.Open("select * from deshabilita_est where numero = '" & Replace(num_est_bt_gprs_m4, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    ' EOF means the station number is not in deshabilita_est, so the event goes to
                    ' the live queue.
                    If rec_desd_gprs_update.EOF = True Then
                        ' The code gains the channel, so code 1101 on channel 3 becomes "1101 -
                        ' (3)". The description gains the owner name and the user/zone in
                        ' parentheses.
                        array_temp_dat_id_m4({cuenta_bt_gprs_m4, nom_cuenta_bt_gprs_m4, particion_bt_gprs_m4, tipo_bt_gprs_m4, prioridad_bt_gprs_m4, codigo_bt_gprs_m4 + " - (" & canal_bt_gprs_m4 & ")", descripcion_bt_gprs_m4 + " - " + rec_tagp_gprs.Fields("nombre").Value.ToString + " - " & "(" & us_zn_bt_gprs_m4 & ")", num_part_bt_gprs_m4, num_est_bt_gprs_m4, "", procedimiento_bt_gprs_m4, receptor_bt_gprs_m4, linea_bt_gprs_m4, "", Nothing})
                        thread_sms_whats = New System.Threading.Thread(AddressOf send_sms_msj_whats_group_gps)
                        ' The sender takes a single object array. nombre is read into a string
                        ' here because the recordset is closed shortly after the thread starts.
                        thread_sms_whats.Start(New Object() {cuenta_bt_gprs_m4, num_part_bt_gprs_m4, nom_cuenta_bt_gprs_m4, tag_gprs_m4, longitud_bt_gprs_m4, latitud_bt_gprs_m4, fecha_g_bt_gprs_m4, hora_g_bt_gprs_m4, tipo_bt_gprs_m4, prioridad_bt_gprs_m4, codigo_bt_gprs_m4, descripcion_bt_gprs_m4, particion_bt_gprs_m4, us_zn_bt_gprs_m4, rec_tagp_gprs.Fields("nombre").Value.ToString, Nothing})
                    Else
                        ' The history time and date come from the server clock at write time, not
                        ' from the device's fecha and hora values.
                        If idioma = "English" Then
                            hist_dat_id({cuenta_bt_gprs_m4, num_part_bt_gprs_m4, codigo_bt_gprs_m4, tipo_bt_gprs_m4, prioridad_bt_gprs_m4, descripcion_bt_gprs_m4 + " - " + rec_tagp_gprs.Fields("nombre").Value.ToString + " - " & "(" & us_zn_bt_gprs_m4 & ")", nom_cuenta_bt_gprs_m4, particion_bt_gprs_m4, Format(Now().ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now().ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon + " Automatic Dispatch System - No Procedure Selected Event", receptor_bt_gprs_m4, linea_bt_gprs_m4, Nothing})
                        Else
                            hist_dat_id({cuenta_bt_gprs_m4, num_part_bt_gprs_m4, codigo_bt_gprs_m4, tipo_bt_gprs_m4, prioridad_bt_gprs_m4, descripcion_bt_gprs_m4 + " - " + rec_tagp_gprs.Fields("nombre").Value.ToString + " - " & "(" & us_zn_bt_gprs_m4 & ")", nom_cuenta_bt_gprs_m4, particion_bt_gprs_m4, Format(Now().ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now().ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon + " Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_bt_gprs_m4, linea_bt_gprs_m4, Nothing})
                        End If

                    End If
                    If rec_desd_gprs_update IsNot Nothing Then
                        If rec_desd_gprs_update.State > 0 Then
                            rec_desd_gprs_update.Close()
                        End If
                        rec_desd_gprs_update = Nothing

                    End If
                Else
                    Try
                        array_temp_dat_id_m4({cuenta_bt_gprs_m4, nom_cuenta_bt_gprs_m4, particion_bt_gprs_m4, tipo_bt_gprs_m4, prioridad_bt_gprs_m4, codigo_bt_gprs_m4 + " - (" & canal_bt_gprs_m4 & ")", descripcion_bt_gprs_m4 + " - " & "(" & us_zn_bt_gprs_m4 & ")", num_part_bt_gprs_m4, num_est_bt_gprs_m4, "", procedimiento_bt_gprs_m4, receptor_bt_gprs_m4, linea_bt_gprs_m4, "", Nothing})
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servidor - Module2.4 - BastronGprs TempId")
                    End Try
                End If
                ' This check covers the path where the named-tag block was skipped. After the
                ' inner close has set the variable to Nothing, it does nothing.
                If rec_desd_gprs_update IsNot Nothing Then
                    If rec_desd_gprs_update.State > 0 Then
                        rec_desd_gprs_update.Close()
                    End If
                    rec_desd_gprs_update = Nothing

                End If
            Else


                ' An inner Try means a failure while queuing an unknown tag is logged under its
                ' own label. Execution then continues to close the tag recordset.
                Try
                    array_temp_dat_id_m4({cuenta_bt_gprs_m4, nom_cuenta_bt_gprs_m4, particion_bt_gprs_m4, tipo_bt_gprs_m4, prioridad_bt_gprs_m4, codigo_bt_gprs_m4 + " - (" & canal_bt_gprs_m4 & ")", descripcion_bt_gprs_m4 + " - " & "(" & us_zn_bt_gprs_m4 & ")", num_part_bt_gprs_m4, num_est_bt_gprs_m4, "", procedimiento_bt_gprs_m4, receptor_bt_gprs_m4, linea_bt_gprs_m4, "", Nothing})

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.4 - BastronGprs TempId")
                End Try
            End If
            If rec_tagp_gprs IsNot Nothing Then
                If rec_tagp_gprs.State > 0 Then
                    rec_tagp_gprs.Close()
                End If
                rec_tagp_gprs = Nothing
            End If
            baston_gprs = True
            Exit Function
        Catch ex As Exception
            Err.Clear()
            ' The log text carries the account, partition number, code, partition and description
            ' so the failing event can be traced.
            errors_log(ex.Message, "Servidor - Module2.4 - GRPS Event" + cuenta_bt_gprs_m4 + " - " + nom_cuenta_bt_gprs_m4 + " num_part: " + num_part_bt_gprs_m4 + " codigo: " + codigo_bt_gprs_m4 + " particion:" + particion_bt_gprs_m4 + " descrip: " + descripcion_bt_gprs_m4)
            If rec_desd_gprs_update IsNot Nothing Then
                If rec_desd_gprs_update.State > 0 Then rec_desd_gprs_update.Close()
            End If
            If rec_tagp_gprs IsNot Nothing Then
                If rec_tagp_gprs.State > 0 Then rec_tagp_gprs.Close()
            End If
        End Try
    End Function

#End Region
End Module
