Partial Module Module2_7

    ''' <summary>
    ''' Handles a GPRS button event for one account. The tag is resolved to a name, then the station
    ''' is checked against the disabled list. An enabled station's event goes to the operator queue
    ''' through temp_dat_id_m7, and alert sending runs on a background thread held in
    ''' thread_sms_whats. A disabled station's event is written straight to history as an automatic
    ''' dispatch. Unknown tags are still queued, with no tag name in the text and no alerts. The
    ''' field is shared by all calls and replaced on each alert, so it only refers to the most
    ''' recent thread.
    ''' </summary>
    Dim thread_sms_whats As Threading.Thread

    ''' <summary>
    ''' Returns True when the steps succeed, and False when an exception is caught, since the Catch
    ''' block has no Return and the Boolean default is False.
    ''' </summary>
    Private Function baston_gprs(ByVal cuenta_bt_gprs_m7 As String, ByVal nom_cuenta_bt_gprs_m7 As String, ByVal num_part_bt_gprs_m7 As String,
                                  ByVal codigo_bt_gprs_m7 As String, ByVal us_zn_bt_gprs_m7 As String, ByVal tag_gprs_m7 As String,
                             ByVal num_est_bt_gprs_m7 As String, ByVal tipo_bt_gprs_m7 As String, ByVal prioridad_bt_gprs_m7 As String, ByVal descripcion_bt_gprs_m7 As String,
                             ByVal particion_bt_gprs_m7 As String, ByVal canal_bt_gprs_m7 As String, ByVal procedimiento_bt_gprs_m7 As String,
                             ByVal receptor_bt_gprs_m7 As String, ByVal linea_bt_gprs_m7 As String, ByVal no_busca_zona_bt_gprs_m7 As String,
                             ByVal fecha_g_bt_gprs_m7 As String, ByVal hora_g_bt_gprs_m7 As String, ByVal longitud_bt_gprs_m7 As String, ByVal latitud_bt_gprs_m7 As String) As Boolean
        Dim rec_tag As New ADODB.Recordset
        Dim rect_est_d As ADODB.Recordset = Nothing
        Try
            ' Single quotes are doubled so a tag such as O'B becomes O''B inside the SQL literal;
            ' the station number below gets the same treatment.
            rec_tag.Open("select * from tag_gprs where  tag = '" & Replace(tag_gprs_m7, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rec_tag.EOF = False Then
                ' A tag row with a null or empty name is queued without a name, as an unknown tag
                ' is; DBNull converts to an empty string, so evaluating both sides of And does not
                ' throw.
                If Not IsDBNull(rec_tag.Fields("nombre").Value) And rec_tag.Fields("nombre").Value.ToString <> "" Then
                    rect_est_d = New ADODB.Recordset
                    rect_est_d.Open("select * from deshabilita_est where numero = '" & Replace(num_est_bt_gprs_m7, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    ' No row in deshabilita_est means the station is enabled, so the event goes to
                    ' operators.
                    If rect_est_d.EOF = True Then
                        ' Code and description are composed for display: code 1101 on channel 3
                        ' becomes "1101 - (3)", and the description gets the tag name and
                        ' user/zone appended, as "Panic - Unit 4 - (12)".
                        temp_dat_id_m7(New String() {cuenta_bt_gprs_m7, nom_cuenta_bt_gprs_m7,
                                particion_bt_gprs_m7, tipo_bt_gprs_m7, prioridad_bt_gprs_m7, codigo_bt_gprs_m7 & " - (" & canal_bt_gprs_m7 & ")",
                                descripcion_bt_gprs_m7 & " - " & rec_tag.Fields("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m7 & ")",
                                num_part_bt_gprs_m7, num_est_bt_gprs_m7, "", procedimiento_bt_gprs_m7,
                                receptor_bt_gprs_m7, linea_bt_gprs_m7, "", Nothing})
                        ' Alerts run on their own thread so the caller is not held up by
                        ' SMS/WhatsApp sending; the target receives the Object array as its single
                        ' parameter.
                        thread_sms_whats = New Threading.Thread(AddressOf send_sms_msj_whats_group_gps)
                        thread_sms_whats.Start(New Object() {cuenta_bt_gprs_m7, num_part_bt_gprs_m7, nom_cuenta_bt_gprs_m7, tag_gprs_m7, longitud_bt_gprs_m7, latitud_bt_gprs_m7, fecha_g_bt_gprs_m7, hora_g_bt_gprs_m7, tipo_bt_gprs_m7,
                                        prioridad_bt_gprs_m7, codigo_bt_gprs_m7, descripcion_bt_gprs_m7, particion_bt_gprs_m7, us_zn_bt_gprs_m7, rec_tag.Fields("nombre").Value.ToString, Nothing})
                    Else
                        ' The note language follows the global idioma setting; both branches
                        ' otherwise write the same fields, stamped with the current local time and
                        ' date.
                        If idioma = "English" Then
                            hist_dat_id({cuenta_bt_gprs_m7, num_part_bt_gprs_m7, codigo_bt_gprs_m7, tipo_bt_gprs_m7, prioridad_bt_gprs_m7,
                              descripcion_bt_gprs_m7 & " - " & rec_tag.Fields("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m7 & ")",
                              nom_cuenta_bt_gprs_m7, particion_bt_gprs_m7, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                              Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"),
                              hora_mon & " Automatic Dispatch System - No Procedure Selected Event", receptor_bt_gprs_m7, linea_bt_gprs_m7, Nothing})
                        Else
                            hist_dat_id({cuenta_bt_gprs_m7, num_part_bt_gprs_m7, codigo_bt_gprs_m7, tipo_bt_gprs_m7, prioridad_bt_gprs_m7,
                              descripcion_bt_gprs_m7 & " - " & rec_tag.Fields("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m7 & ")",
                              nom_cuenta_bt_gprs_m7, particion_bt_gprs_m7, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                              Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"),
                              hora_mon & " Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_bt_gprs_m7, linea_bt_gprs_m7, Nothing})
                        End If
                    End If
                    ' Only an open recordset (State > 0) is closed, which avoids an error when
                    ' Open did not succeed; setting it to Nothing makes the next check skip it.
                    If Not rect_est_d Is Nothing Then
                        If rect_est_d.State > 0 Then
                            rect_est_d.Close()
                        End If
                        rect_est_d = Nothing
                    End If
                Else
                    Try
                        temp_dat_id_m7({cuenta_bt_gprs_m7, nom_cuenta_bt_gprs_m7,
                                particion_bt_gprs_m7, tipo_bt_gprs_m7, prioridad_bt_gprs_m7, codigo_bt_gprs_m7 & " - (" & canal_bt_gprs_m7 & ")",
                                descripcion_bt_gprs_m7 & " - (" & us_zn_bt_gprs_m7 & ")", num_part_bt_gprs_m7, num_est_bt_gprs_m7, "", procedimiento_bt_gprs_m7, receptor_bt_gprs_m7, linea_bt_gprs_m7, "", Nothing})
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servidor - Module2.7 - BastronGprs TempId")
                    End Try
                End If
                ' Also reached when the tag name was empty, where rect_est_d was never assigned
                ' and this check does nothing.
                If Not rect_est_d Is Nothing Then
                    If rect_est_d.State > 0 Then
                        rect_est_d.Close()
                    End If
                    rect_est_d = Nothing
                End If
            Else
                ' Errors from queuing an unknown tag are caught here so that rec_tag is still
                ' closed below.
                Try
                    temp_dat_id_m7({cuenta_bt_gprs_m7, nom_cuenta_bt_gprs_m7,
                            particion_bt_gprs_m7, tipo_bt_gprs_m7, prioridad_bt_gprs_m7, codigo_bt_gprs_m7 & " - (" & canal_bt_gprs_m7 & ")",
                            descripcion_bt_gprs_m7 & " - (" & us_zn_bt_gprs_m7 & ")", num_part_bt_gprs_m7, num_est_bt_gprs_m7, "", procedimiento_bt_gprs_m7, receptor_bt_gprs_m7, linea_bt_gprs_m7, "", Nothing})
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.7 - BastronGprs TempId")
                End Try
            End If
            If Not rec_tag Is Nothing Then
                If rec_tag.State > 0 Then
                    rec_tag.Close()
                End If
                rec_tag = Nothing
            End If
            Return True
        Catch ex As Exception
            Err.Clear()
            ' The log entry carries account, partition, code and description so the failing event
            ' can be identified.
            errors_log(ex.Message, "Servidor - Module2.7 - GRPS Event" & cuenta_bt_gprs_m7 & " - " & nom_cuenta_bt_gprs_m7 & " num_part: " & num_part_bt_gprs_m7 & " codigo: " & codigo_bt_gprs_m7 & " particion:" & particion_bt_gprs_m7 & " descrip: " & descripcion_bt_gprs_m7)
            If Not rect_est_d Is Nothing Then
                If rect_est_d.State > 0 Then rect_est_d.Close()
            End If
            If Not rec_tag Is Nothing Then
                If rec_tag.State > 0 Then rec_tag.Close()
            End If
        End Try
    End Function

End Module
