' Handles one incoming GPRS tag event by looking the tag up in tag_gprs and routing the event by
' the tag's name. If the tag has a name and its station number has no row in deshabilita_est, the
' event is queued through temp_dat_id_m6. That event's coordinates and fields are also handed to
' send_sms_msj_whats_group_gps on a background thread. If the station is listed there, the event
' goes straight to history through hist_dat_id as an automatic dispatch. An unknown or unnamed tag
' is only queued, with no name in its description, and both lookups share the connection dbs.
Partial Module Module2_6

    ''' <summary>
    ''' Returns True once routing finishes and False when an exception reaches the outer handler,
    ''' because the function value is never assigned on that path.
    ''' </summary>
    Private Function baston_gprs(ByVal cuenta_bt_gprs_m6 As String, ByVal nom_cuenta_bt_gprs_m6 As String, ByVal num_part_bt_gprs_m6 As String, ByVal codigo_bt_gprs_m6 As String, ByVal us_zn_bt_gprs_m6 As String, ByVal tag_gprs_m6 As String, ByVal num_est_bt_gprs_m6 As String, ByVal tipo_bt_gprs_m6 As String, ByVal prioridad_bt_gprs_m6 As String, ByVal descripcion_bt_gprs_m6 As String, ByVal particion_bt_gprs_m6 As String, ByVal canal_bt_gprs_m6 As String, ByVal procedimiento_bt_gprs_m6 As String, ByVal receptor_bt_gprs_m6 As String, ByVal linea_bt_gprs_m6 As String, ByVal no_busca_zona_bt_gprs_m6 As String, ByVal fecha_g_bt_gprs_m6 As String, ByVal hora_g_bt_gprs_m6 As String, ByVal longitud_bt_gprs_m6 As String, ByVal latitud_bt_gprs_m6 As String) As Boolean
        Dim reg_gprs As ADODB.Recordset
        Dim reg_deshab_gprs As ADODB.Recordset

        Try
            reg_gprs = New ADODB.Recordset
            ' Single quotes in the tag are doubled, so a value such as O'Neil becomes 'O''Neil'
            ' inside the SQL literal and does not end it early. Only the existence of a row and
            ' its nombre field are used afterwards.
            reg_gprs.Open("select * from tag_gprs where  tag_gprs = '" & Replace(tag_gprs_m6, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If reg_gprs.EOF <> True Then
                ' A known tag whose nombre is DBNull or empty is queued without a name, as an
                ' unknown tag is, and not written to history.
                If IsDBNull(reg_gprs.Fields("nombre").Value) = False And reg_gprs.Fields("nombre").Value.ToString <> "" Then
                    reg_deshab_gprs = New ADODB.Recordset
                    ' A matching row for this station number sends the event to the history branch
                    ' instead of the queue. The same quote doubling protects the literal.
                    reg_deshab_gprs.Open("select * from deshabilita_est where numero = '" & Replace(num_est_bt_gprs_m6, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                    If reg_deshab_gprs.EOF = True Then
                        ' The code gets its channel in brackets and the description gets the tag
                        ' name and zone. For example, code E120 with channel 3 gives E120 - (3),
                        ' and description Panic with name Unit 4 and zone 12 gives Panic - Unit 4
                        ' - (12).
                        temp_dat_id_m6(New String() {cuenta_bt_gprs_m6, nom_cuenta_bt_gprs_m6, particion_bt_gprs_m6, tipo_bt_gprs_m6, prioridad_bt_gprs_m6, codigo_bt_gprs_m6 & " - (" & canal_bt_gprs_m6 & ")", descripcion_bt_gprs_m6 & " - " & reg_gprs.Fields("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m6 & ")", num_part_bt_gprs_m6, num_est_bt_gprs_m6, "", procedimiento_bt_gprs_m6, receptor_bt_gprs_m6, linea_bt_gprs_m6, "", Nothing})

                        ' Sixteen slots are allocated but only 0 through 14 are filled, so index
                        ' 15 stays Nothing. The thread procedure receives the values in exactly
                        ' this order.
                        Dim values_tag_gps(15) As Object
                        values_tag_gps(0) = cuenta_bt_gprs_m6
                        values_tag_gps(1) = num_part_bt_gprs_m6
                        values_tag_gps(2) = nom_cuenta_bt_gprs_m6
                        values_tag_gps(3) = tag_gprs_m6
                        values_tag_gps(4) = longitud_bt_gprs_m6
                        values_tag_gps(5) = latitud_bt_gprs_m6
                        values_tag_gps(6) = fecha_g_bt_gprs_m6
                        values_tag_gps(7) = hora_g_bt_gprs_m6
                        values_tag_gps(8) = tipo_bt_gprs_m6
                        values_tag_gps(9) = prioridad_bt_gprs_m6
                        values_tag_gps(10) = codigo_bt_gprs_m6
                        values_tag_gps(11) = descripcion_bt_gprs_m6
                        values_tag_gps(12) = particion_bt_gprs_m6
                        values_tag_gps(13) = us_zn_bt_gprs_m6
                        values_tag_gps(14) = reg_gprs.Fields("nombre").Value.ToString
                        ' The thread is started and not joined, so sending runs on after this
                        ' function returns. The module-level thread_sms_whats is overwritten on
                        ' each call and keeps only the newest thread.
                        thread_sms_whats = New Threading.Thread(AddressOf send_sms_msj_whats_group_gps)
                        thread_sms_whats.Start(values_tag_gps)




                    Else
                        ' Only the exact value English selects the English text; any other idioma
                        ' writes the Spanish one. Time and date come from the server clock at this
                        ' moment, formatted like 14:05:09 and dd/MM/yyyy.
                        If idioma = "English" Then
                            Call hist_dat_id(New String() {cuenta_bt_gprs_m6, num_part_bt_gprs_m6, codigo_bt_gprs_m6, tipo_bt_gprs_m6, prioridad_bt_gprs_m6, descripcion_bt_gprs_m6 & " - " & reg_gprs.Fields("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m6 & ")", nom_cuenta_bt_gprs_m6, particion_bt_gprs_m6, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Automatic Dispatch System - No Procedure Selected Event", receptor_bt_gprs_m6, linea_bt_gprs_m6, Nothing})
                        Else
                            Call hist_dat_id(New String() {cuenta_bt_gprs_m6, num_part_bt_gprs_m6, codigo_bt_gprs_m6, tipo_bt_gprs_m6, prioridad_bt_gprs_m6, descripcion_bt_gprs_m6 & " - " & reg_gprs.Fields("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m6 & ")", nom_cuenta_bt_gprs_m6, particion_bt_gprs_m6, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_bt_gprs_m6, linea_bt_gprs_m6, Nothing})
                        End If

                    End If

                    ' Closing and clearing the recordset here means the following check on the
                    ' same variable finds it already Nothing.
                    If Not reg_deshab_gprs Is Nothing Then
                        If reg_deshab_gprs.State > 0 Then
                            reg_deshab_gprs.Close()
                        End If
                        reg_deshab_gprs = Nothing
                    End If
                Else
                    Try
                        ' Here the description carries no tag name, for example Panic - (12). A
                        ' failure is logged and swallowed, so the function still returns True.
                        Call temp_dat_id_m6(New String() {cuenta_bt_gprs_m6, nom_cuenta_bt_gprs_m6, particion_bt_gprs_m6, tipo_bt_gprs_m6, prioridad_bt_gprs_m6, codigo_bt_gprs_m6 & " - (" & canal_bt_gprs_m6 & ")", descripcion_bt_gprs_m6 & " - (" & us_zn_bt_gprs_m6 & ")", num_part_bt_gprs_m6, num_est_bt_gprs_m6, "", procedimiento_bt_gprs_m6, receptor_bt_gprs_m6, linea_bt_gprs_m6, "", Nothing})
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servidor - Module2.6 - BastronGprs TempId")
                    End Try
                End If

                If Not reg_deshab_gprs Is Nothing Then
                    If reg_deshab_gprs.State > 0 Then
                        reg_deshab_gprs.Close()
                    End If
                    reg_deshab_gprs = Nothing
                End If

            Else
                Try
                    Call temp_dat_id_m6(New String() {cuenta_bt_gprs_m6, nom_cuenta_bt_gprs_m6, particion_bt_gprs_m6, tipo_bt_gprs_m6, prioridad_bt_gprs_m6, codigo_bt_gprs_m6 & " - (" & canal_bt_gprs_m6 & ")", descripcion_bt_gprs_m6 & " - (" & us_zn_bt_gprs_m6 & ")", num_part_bt_gprs_m6, num_est_bt_gprs_m6, "", procedimiento_bt_gprs_m6, receptor_bt_gprs_m6, linea_bt_gprs_m6, "", Nothing})
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.6 - BastronGprs TempId")
                End Try


            End If

            ' A recordset is closed only when its State is nonzero; calling Close on an unopened
            ' ADO recordset raises an error.
            If Not reg_gprs Is Nothing Then
                If reg_gprs.State > 0 Then
                    reg_gprs.Close()
                End If
                reg_gprs = Nothing
            End If
            ' The result is True here, and False after a caught error.
            baston_gprs = True
        Catch ex As Exception
            Err.Clear()
            ' The log entry includes account, name, partition number, code, partition and
            ' description, so the failed event can be identified afterwards.
            errors_log(ex.Message, "Servidor - Module2.6 - GRPS Event" & cuenta_bt_gprs_m6 & " - " & nom_cuenta_bt_gprs_m6 & " num_part: " & num_part_bt_gprs_m6 & " codigo: " & codigo_bt_gprs_m6 & " particion:" & particion_bt_gprs_m6 & " descrip: " & descripcion_bt_gprs_m6)
            ' reg_deshab_gprs may never have been assigned if the error came before its lookup, so
            ' it is checked for Nothing first.
            If Not reg_deshab_gprs Is Nothing Then
                If reg_deshab_gprs.State > 0 Then reg_deshab_gprs.Close()
            End If
            If Not reg_gprs Is Nothing Then
                If reg_gprs.State > 0 Then reg_gprs.Close()
            End If
        End Try
    End Function


End Module
