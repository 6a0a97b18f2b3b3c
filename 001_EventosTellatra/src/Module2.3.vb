Imports System.Threading

Partial Module Module2
    ''' <summary>
    ''' Shared by every call: each enabled event stores a new thread here and overwrites the
    ''' previous one, so only the latest alert thread is referenced while earlier ones keep running.
    ''' </summary>
    Dim thread_sms_whats As Thread

    ''' <summary>
    ''' Success sets True at the end, and an exception leaves the default
    ''' False. Callers can tell the outcomes apart from the result.
    ''' </summary>
    Private Function baston_gprs(cuenta_bt_gprs_m0 As String,
              nom_cuenta_bt_gprs_m0 As String,
              num_part_bt_gprs_m0 As String,
              codigo_bt_gprs_m0 As String,
              us_zn_bt_gprs_m0 As String,
              tag_gprs_m0 As String,
              num_est_bt_gprs_m0 As String,
              tipo_bt_gprs_m0 As String,
              prioridad_bt_gprs_m0 As String,
              descripcion_bt_gprs_m0 As String,
              particion_bt_gprs_m0 As String,
              canal_bt_gprs_m0 As String,
              procedimiento_bt_gprs_m0 As String,
              receptor_bt_gprs_m0 As String,
              linea_bt_gprs_m0 As String,
              no_busca_zona_bt_gprs_m0 As String,
              fecha_g_bt_gprs_m0 As String,
              hora_g_bt_gprs_m0 As String,
              longitud_bt_gprs_m0 As String,
              latitud_bt_gprs_m0 As String) As Boolean
        Dim est_d_rs_gprs As ADODB.Recordset = Nothing
        Dim tag_rs_gprs As ADODB.Recordset = Nothing
        Try
            tag_rs_gprs = New ADODB.Recordset
            ' Single quotes are doubled so the tag can sit inside the SQL literal.
            tag_rs_gprs.Open("select * from tag_gprs where  tag = '" + Replace(tag_gprs_m0, "'", "''") + "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If tag_rs_gprs.EOF = False Then

                ' A tag row whose name is null or empty is queued without a name, as an unknown
                ' tag is, with no alerts and no history.
                If IsDBNull(tag_rs_gprs.Fields("nombre").Value) = False And tag_rs_gprs.Fields("nombre").Value.ToString <> "" Then

                    est_d_rs_gprs = New ADODB.Recordset
                    ' A row for this state number marks it as disabled. EOF, meaning no row, means
                    ' the state is enabled.
                    est_d_rs_gprs.Open("select * from deshabilita_est where numero = '" + Replace(num_est_bt_gprs_m0, "'", "''") + "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    ' For an enabled state, the queued code gets the channel appended. For
                    ' example, code "E120" on channel "3" becomes "E120 - (3)". The description
                    ' gets the tag name and user/zone, so "Panic" with name "Unit 5" and zone "U1"
                    ' becomes "Panic - Unit 5 - (U1)".
                    If est_d_rs_gprs.EOF = True Then
                        'esta habilitado el estado donde se reporto el evento gprs
                        temp_dat_id_m0({cuenta_bt_gprs_m0, nom_cuenta_bt_gprs_m0, particion_bt_gprs_m0, tipo_bt_gprs_m0, prioridad_bt_gprs_m0, codigo_bt_gprs_m0 + " - (" + canal_bt_gprs_m0 + ")", descripcion_bt_gprs_m0 + " - " + tag_rs_gprs.Fields("nombre").Value.ToString + " - (" + us_zn_bt_gprs_m0 + ")", num_part_bt_gprs_m0, num_est_bt_gprs_m0, "", procedimiento_bt_gprs_m0, receptor_bt_gprs_m0, linea_bt_gprs_m0, "", Nothing})

                        ' The alert thread receives one 16-element object array whose order must
                        ' match what send_sms_msj_whats_group_gps reads, ending with Nothing.
                        ' Start returns at once, so queueing never waits on SMS/WhatsApp delivery.
                        thread_sms_whats = New Thread(AddressOf send_sms_msj_whats_group_gps)
                        thread_sms_whats.Start(New Object() {cuenta_bt_gprs_m0, num_part_bt_gprs_m0, nom_cuenta_bt_gprs_m0, tag_gprs_m0, longitud_bt_gprs_m0,
                                                       latitud_bt_gprs_m0, fecha_g_bt_gprs_m0, hora_g_bt_gprs_m0, tipo_bt_gprs_m0,
                                                       prioridad_bt_gprs_m0, codigo_bt_gprs_m0,
                                                       descripcion_bt_gprs_m0, particion_bt_gprs_m0, us_zn_bt_gprs_m0,
                                                       tag_rs_gprs.Fields("nombre").Value.ToString, Nothing})

                    Else
                        ' The language only chooses the history text. Every other field matches
                        ' the queued event, including the name-enriched description.
                        If idioma = "English" Then
                            ' ToUniversalTime followed by ToLocalTime gives local time again. The
                            ' timestamp is written as HH:mm:ss and dd/MM/yyyy, and hora_mon is
                            ' prefixed to the dispatch note.
                            hist_dat_id_m0({cuenta_bt_gprs_m0, num_part_bt_gprs_m0, codigo_bt_gprs_m0, tipo_bt_gprs_m0,
                                           prioridad_bt_gprs_m0, descripcion_bt_gprs_m0 + " - " + tag_rs_gprs.Fields("nombre").Value.ToString + " - (" + us_zn_bt_gprs_m0 + ")", nom_cuenta_bt_gprs_m0,
                                           particion_bt_gprs_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                           Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"),
                                           hora_mon + " Automatic Dispatch System - " + "No Procedure Selected Event",
                                           receptor_bt_gprs_m0, linea_bt_gprs_m0, Nothing})
                        Else
                            hist_dat_id_m0({cuenta_bt_gprs_m0, num_part_bt_gprs_m0, codigo_bt_gprs_m0, tipo_bt_gprs_m0,
                                           prioridad_bt_gprs_m0, descripcion_bt_gprs_m0 + " - " + tag_rs_gprs.Fields("nombre").Value.ToString + " - (" + us_zn_bt_gprs_m0 + ")", nom_cuenta_bt_gprs_m0,
                                           particion_bt_gprs_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                           Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"),
                                           hora_mon + " Despacho Automático del Sistema - " + "Sin Trámite de Evento Seleccionado",
                                           receptor_bt_gprs_m0, linea_bt_gprs_m0, Nothing})
                        End If

                    End If

                    ' The recordset is closed once the state is decided, then set to Nothing, so
                    ' the later check at this level sees it already released.
                    If est_d_rs_gprs IsNot Nothing Then
                        If est_d_rs_gprs.State > 0 Then est_d_rs_gprs.Close()
                        est_d_rs_gprs = Nothing
                    End If

                Else
                    Try
                        temp_dat_id_m0({cuenta_bt_gprs_m0, nom_cuenta_bt_gprs_m0, particion_bt_gprs_m0, tipo_bt_gprs_m0, prioridad_bt_gprs_m0, codigo_bt_gprs_m0 + " - (" + canal_bt_gprs_m0 + ")", descripcion_bt_gprs_m0 + " - (" + us_zn_bt_gprs_m0 + ")", num_part_bt_gprs_m0, num_est_bt_gprs_m0, "", procedimiento_bt_gprs_m0, receptor_bt_gprs_m0, linea_bt_gprs_m0, "", Nothing})
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servidor - Module2.0 - BastronGprs TempId")
                    End Try
                End If

                If est_d_rs_gprs IsNot Nothing Then
                    If est_d_rs_gprs.State > 0 Then est_d_rs_gprs.Close()
                    est_d_rs_gprs = Nothing
                End If
            Else
                ' An unknown tag is still queued, just without a name in the description. The
                ' inner Try logs a failure under its own label and then carries on to close the
                ' tag recordset.
                Try
                    temp_dat_id_m0({cuenta_bt_gprs_m0, nom_cuenta_bt_gprs_m0, particion_bt_gprs_m0, tipo_bt_gprs_m0, prioridad_bt_gprs_m0, codigo_bt_gprs_m0 + " - (" + canal_bt_gprs_m0 + ")", descripcion_bt_gprs_m0 + " - (" + us_zn_bt_gprs_m0 + ")", num_part_bt_gprs_m0, num_est_bt_gprs_m0, "", procedimiento_bt_gprs_m0, receptor_bt_gprs_m0, linea_bt_gprs_m0, "", Nothing})
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.0 - BastronGprs TempId")
                End Try

            End If

            ' Reached only if nothing threw earlier. The outer Catch closes any recordset
            ' still open.
            If tag_rs_gprs IsNot Nothing Then
                If tag_rs_gprs.State > 0 Then tag_rs_gprs.Close()
                tag_rs_gprs = Nothing
            End If
            baston_gprs = True
        Catch ex As Exception
            Err.Clear()
            ' The log text carries the account, name, partition number, code, partition and
            ' description, so the failed event can be identified from the log alone.
            errors_log(ex.Message, "Servidor - Module2.0 - GRPS Event" + cuenta_bt_gprs_m0 + " - " + nom_cuenta_bt_gprs_m0 + " num_part: " + num_part_bt_gprs_m0 + " codigo: " + codigo_bt_gprs_m0 + " particion:" + particion_bt_gprs_m0 + " descrip: " + descripcion_bt_gprs_m0)
            If est_d_rs_gprs IsNot Nothing Then
                If est_d_rs_gprs.State > 0 Then est_d_rs_gprs.Close()
                est_d_rs_gprs = Nothing
            End If
            If tag_rs_gprs IsNot Nothing Then
                If tag_rs_gprs.State > 0 Then tag_rs_gprs.Close()
                tag_rs_gprs = Nothing
            End If
        End Try
    End Function

End Module
