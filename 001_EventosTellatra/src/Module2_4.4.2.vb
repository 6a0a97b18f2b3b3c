' Takes one GPS tag event and looks the tag up in tag_gprs; for a tag with an owner name, it also
' checks deshabilita_est for the station number. A named tag whose station has no deshabilita_est
' row is queued through array_temp_dat_id_m4 with the owner name added, and a background thread
' then runs send_sms_msj_whats_group_gps with the event data. A matching row sends the event to
' hist_dat_id instead, with an automatic-dispatch note in the language set by idioma. An unknown
' tag, or one without a name, is queued without the name and starts no thread.
Partial Module Module2_4

    ''' <summary>
    ''' Handles one panic event from a GPS tag. Returns True once handled, and False through the
    ''' logged exception.
    ''' </summary>
    Private Function baston_gprs(ByVal cuenta_bt_gprs_m4 As String, ByVal nom_cuenta_bt_gprs_m4 As String, ByVal num_part_bt_gprs_m4 As String, ByVal codigo_bt_gprs_m4 As String, ByVal us_zn_bt_gprs_m4 As String, ByVal tag_gprs_m4 As String, ByVal num_est_bt_gprs_m4 As String, ByVal tipo_bt_gprs_m4 As String, ByVal prioridad_bt_gprs_m4 As String, ByVal descripcion_bt_gprs_m4 As String, ByVal particion_bt_gprs_m4 As String, ByVal canal_bt_gprs_m4 As String, ByVal procedimiento_bt_gprs_m4 As String, ByVal receptor_bt_gprs_m4 As String, ByVal linea_bt_gprs_m4 As String, ByVal no_busca_zona_bt_gprs_m4 As String, ByVal fecha_g_bt_gprs_m4 As String, ByVal hora_g_bt_gprs_m4 As String, ByVal longitud_bt_gprs_m4 As String, ByVal latitud_bt_gprs_m4 As String) As Boolean
        ' Only created on the named-tag path, so the later Nothing checks cover every path on
        ' which it was never opened.
        Dim rss_deshab_es As ADODB.Recordset
        Dim rss_tags_gprs As ADODB.Recordset = Nothing
        Try
            rss_tags_gprs = New ADODB.Recordset
            ' Single quotes are doubled before concatenation, so a tag such as O'1 becomes the SQL
            ' literal 'O''1'.
            rss_tags_gprs.Open("select * from " & "tag_gprs" & " where " & "" & " tag_gprs = '" & Replace(tag_gprs_m4, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' No matching row means the tag is unknown, and the event goes to the unlocated branch
            ' below.
            If rss_tags_gprs.EOF = False Then

                ' The owner name must be non-null and non-empty. Otherwise the event is queued
                ' without a name, as an unknown tag is.
                If Not IsDBNull(rss_tags_gprs.Fields("nombre").Value) And rss_tags_gprs.Fields("nombre").Value.ToString <> "" Then

                    rss_deshab_es = New ADODB.Recordset
                    ' The station number is escaped the same way as the tag.
                    rss_deshab_es.Open("select * from " & "deshabilita_est" & " where " & "numero = '" & Replace(num_est_bt_gprs_m4, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    ' No row for this station means it is not disabled, so the event is queued for
                    ' handling.
                    If rss_deshab_es.EOF = True Then

                        ' The code carries the channel in parentheses: code E120 with channel 3
                        ' gives "E120 - (3)". The description carries the owner name and then the
                        ' user or zone.
                        array_temp_dat_id_m4(New String() {cuenta_bt_gprs_m4, nom_cuenta_bt_gprs_m4, particion_bt_gprs_m4, tipo_bt_gprs_m4, prioridad_bt_gprs_m4, codigo_bt_gprs_m4 & " - (" & canal_bt_gprs_m4 & ")", descripcion_bt_gprs_m4 & " - " & rss_tags_gprs.Fields("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m4 & ")", num_part_bt_gprs_m4, num_est_bt_gprs_m4, "", procedimiento_bt_gprs_m4, receptor_bt_gprs_m4, linea_bt_gprs_m4, "", Nothing})

                        ' The values are passed by position as the thread's single state argument.
                        Dim parametros_sms_send As Object() = New Object() {cuenta_bt_gprs_m4, num_part_bt_gprs_m4, nom_cuenta_bt_gprs_m4, tag_gprs_m4, longitud_bt_gprs_m4, latitud_bt_gprs_m4, fecha_g_bt_gprs_m4, hora_g_bt_gprs_m4, tipo_bt_gprs_m4, prioridad_bt_gprs_m4, codigo_bt_gprs_m4, descripcion_bt_gprs_m4, particion_bt_gprs_m4, us_zn_bt_gprs_m4, rss_tags_gprs.Fields("nombre").Value.ToString, Nothing}
                        ' The shared field is overwritten on each call, so it refers only to the
                        ' latest thread, while earlier threads keep running.
                        thread_sms_whats = New Threading.Thread(AddressOf send_sms_msj_whats_group_gps)
                        ' Start returns at once, so sending does not delay this function.
                        thread_sms_whats.Start(parametros_sms_send)
                    Else
                        ' Any value other than "English" gets the Spanish note.
                        If idioma = "English" Then

                            ' Time and date come from the current local clock, formatted HH:mm:ss
                            ' and dd/MM/yyyy, and the note is prefixed with hora_mon.
                            hist_dat_id(New String() {cuenta_bt_gprs_m4, num_part_bt_gprs_m4, codigo_bt_gprs_m4, tipo_bt_gprs_m4, prioridad_bt_gprs_m4, descripcion_bt_gprs_m4 & " - " & rss_tags_gprs.Fields("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m4 & ")", nom_cuenta_bt_gprs_m4, particion_bt_gprs_m4, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Automatic Dispatch System - No Procedure Selected Event", receptor_bt_gprs_m4, linea_bt_gprs_m4, Nothing})
                        Else
                            hist_dat_id(New String() {cuenta_bt_gprs_m4, num_part_bt_gprs_m4, codigo_bt_gprs_m4, tipo_bt_gprs_m4, prioridad_bt_gprs_m4, descripcion_bt_gprs_m4 & " - " & rss_tags_gprs.Fields("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m4 & ")", nom_cuenta_bt_gprs_m4, particion_bt_gprs_m4, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_bt_gprs_m4, linea_bt_gprs_m4, Nothing})
                        End If

                    End If

                    ' Closing here and setting the variable to Nothing makes the later check find
                    ' Nothing and skip.
                    If Not rss_deshab_es Is Nothing Then

                        If rss_deshab_es.State > 0 Then

                            rss_deshab_es.Close()

                        End If

                        rss_deshab_es = Nothing

                    End If

                Else
                    Try
                        ' Its own Try means a queuing failure is logged under the TempId label and
                        ' the function still returns True.
                        array_temp_dat_id_m4(New String() {cuenta_bt_gprs_m4, nom_cuenta_bt_gprs_m4, particion_bt_gprs_m4, tipo_bt_gprs_m4, prioridad_bt_gprs_m4, codigo_bt_gprs_m4 & " - (" & canal_bt_gprs_m4 & ")", descripcion_bt_gprs_m4 & " - (" & us_zn_bt_gprs_m4 & ")", num_part_bt_gprs_m4, num_est_bt_gprs_m4, "", procedimiento_bt_gprs_m4, receptor_bt_gprs_m4, linea_bt_gprs_m4, "", Nothing})
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servidor - Module2.4 - BastronGprs TempId")
                    End Try
                End If

                If Not rss_deshab_es Is Nothing Then

                    If rss_deshab_es.State > 0 Then

                        rss_deshab_es.Close()

                    End If

                    rss_deshab_es = Nothing

                End If

            Else


                'Evento No Localizado
                Try
                    ' Same unnamed queuing as for a tag without a name, with the same local error
                    ' handling.
                    array_temp_dat_id_m4(New String() {cuenta_bt_gprs_m4, nom_cuenta_bt_gprs_m4, particion_bt_gprs_m4, tipo_bt_gprs_m4, prioridad_bt_gprs_m4, codigo_bt_gprs_m4 & " - (" & canal_bt_gprs_m4 & ")", descripcion_bt_gprs_m4 & " - (" & us_zn_bt_gprs_m4 & ")", num_part_bt_gprs_m4, num_est_bt_gprs_m4, "", procedimiento_bt_gprs_m4, receptor_bt_gprs_m4, linea_bt_gprs_m4, "", Nothing})
                Catch ex As Exception
                    Err.Clear()

                    errors_log(ex.Message, "Servidor - Module2.4 - BastronGprs TempId")

                End Try


            End If

            If Not rss_tags_gprs Is Nothing Then

                If rss_tags_gprs.State > 0 Then

                    rss_tags_gprs.Close()

                End If

                rss_tags_gprs = Nothing

            End If

            ' Reached after every branch, including when an inner queuing failure was only logged.
            Return True

        Catch ex As Exception
            Err.Clear()

            ' The account and event fields are written to the log so the failed event can be
            ' traced.
            errors_log(ex.Message, "Servidor - Module2.4 - GRPS Event" & cuenta_bt_gprs_m4 & " - " & nom_cuenta_bt_gprs_m4 & " num_part: " & num_part_bt_gprs_m4 & " codigo: " & codigo_bt_gprs_m4 & " particion:" & particion_bt_gprs_m4 & " descrip: " & descripcion_bt_gprs_m4)
            ' A recordset may still be open if the exception came mid-branch. The Catch has no
            ' Return, so the function yields the Boolean default, False.
            If Not rss_deshab_es Is Nothing Then
                If rss_deshab_es.State > 0 Then rss_deshab_es.Close()
            End If
            If Not rss_tags_gprs Is Nothing Then
                If rss_tags_gprs.State > 0 Then rss_tags_gprs.Close()
            End If

        End Try

    End Function

End Module
