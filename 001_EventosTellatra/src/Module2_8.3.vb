Imports ADODB
Imports System.Threading

Partial Module Module2_8

    ''' <summary>
    ''' Holds the most recent alert-sending thread. Each event that reaches the operator queue
    ''' replaces this reference with a new thread.
    ''' </summary>
    Private thread_sms_whats As Thread


    ''' <summary>
    ''' Returns True once the event is handled, and False after an error. Errors are logged here and
    ''' not thrown. A tag found with an owner name is either queued plus alerted, or written to
    ''' history. A tag not found, or whose name is null or empty, is queued without a name.
    ''' </summary>
    Private Function baston_gprs(cuenta_bt_gprs_m8 As String, nom_cuenta_bt_gprs_m8 As String, num_part_bt_gprs_m8 As String, codigo_bt_gprs_m8 As String, us_zn_bt_gprs_m8 As String, tag_gprs_m8 As String, num_est_bt_gprs_m8 As String, tipo_bt_gprs_m8 As String, prioridad_bt_gprs_m8 As String, _
                    descripcion_bt_gprs_m8 As String, particion_bt_gprs_m8 As String, canal_bt_gprs_m8 As String, procedimiento_bt_gprs_m8 As String, receptor_bt_gprs_m8 As String, linea_bt_gprs_m8 As String, no_busca_zona_bt_gprs_m8 As String, fecha_g_bt_gprs_m8 As String, hora_g_bt_gprs_m8 As String, longitud_bt_gprs_m8 As String, _
                    latitud_bt_gprs_m8 As String) As Boolean

        ' Starts as Nothing so the cleanup checks further down also work when the station lookup
        ' never runs.
        Dim rs_deshabilita_est_gprs As Recordset = Nothing
        Dim rs_tags_gprs As New Recordset

        Try

            ' Doubling single quotes keeps the tag inside the SQL literal; for example, O'Brien
            ' becomes 'O''Brien'.
            rs_tags_gprs.Open("select * from tag_gprs where  tag = '" & Replace(tag_gprs_m8, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If rs_tags_gprs.EOF = False Then
                ' VB's And evaluates both sides, but DBNull.ToString gives an empty string, so a
                ' null name does not throw.
                If IsDBNull(rs_tags_gprs.Fields("nombre").Value) = False And rs_tags_gprs.Fields("nombre").Value.ToString <> "" Then

                    rs_deshabilita_est_gprs = New Recordset
                    ' Any row for this station number means the station is disabled.
                    rs_deshabilita_est_gprs.Open("select * from deshabilita_est where numero = '" & Replace(num_est_bt_gprs_m8, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    If rs_deshabilita_est_gprs.EOF Then
                        ' Queues the event for operators with the channel appended to the code
                        ' (code 1100 on channel 3 gives "1100 - (3)") and the owner name and
                        ' user/zone appended to the description.
                        temp_dat_id_m8(cuenta_bt_gprs_m8, nom_cuenta_bt_gprs_m8, particion_bt_gprs_m8, tipo_bt_gprs_m8, prioridad_bt_gprs_m8, codigo_bt_gprs_m8 & " - (" & canal_bt_gprs_m8 & ")", descripcion_bt_gprs_m8 & " - " & rs_tags_gprs.Fields("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m8 & ")", num_part_bt_gprs_m8, num_est_bt_gprs_m8, "", procedimiento_bt_gprs_m8, receptor_bt_gprs_m8, linea_bt_gprs_m8, "", Nothing)
                        ' This array is the single argument to send_sms_msj_whats_group_gps, so
                        ' the element order is the only contract between the two.
                        Dim phone_arr_sms As Object() = New Object() {cuenta_bt_gprs_m8, num_part_bt_gprs_m8, nom_cuenta_bt_gprs_m8, tag_gprs_m8, longitud_bt_gprs_m8, latitud_bt_gprs_m8, fecha_g_bt_gprs_m8, hora_g_bt_gprs_m8, tipo_bt_gprs_m8, prioridad_bt_gprs_m8, codigo_bt_gprs_m8, descripcion_bt_gprs_m8, particion_bt_gprs_m8, us_zn_bt_gprs_m8, rs_tags_gprs.Fields("nombre").Value.ToString, Nothing}
                        thread_sms_whats = New Thread(AddressOf send_sms_msj_whats_group_gps)
                        ' Sending runs on its own thread, so this handler returns without waiting
                        ' for the text or WhatsApp delivery.
                        thread_sms_whats.Start(phone_arr_sms)
                    Else
                        ' idioma chooses the language of the automatic-dispatch note, which is
                        ' prefixed with hora_mon.
                        If idioma = "English" Then
                            ' Now.ToUniversalTime.ToLocalTime yields local time, written as
                            ' HH:mm:ss and dd/MM/yyyy, in the order the history call takes them.
                            hist_dat_id_m8(cuenta_bt_gprs_m8, num_part_bt_gprs_m8, codigo_bt_gprs_m8, tipo_bt_gprs_m8, prioridad_bt_gprs_m8, descripcion_bt_gprs_m8 & " - " & rs_tags_gprs.Fields("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m8 & ")", nom_cuenta_bt_gprs_m8, particion_bt_gprs_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Automatic Dispatch System - No Procedure Selected Event", receptor_bt_gprs_m8, linea_bt_gprs_m8, Nothing)
                        Else
                            hist_dat_id_m8(cuenta_bt_gprs_m8, num_part_bt_gprs_m8, codigo_bt_gprs_m8, tipo_bt_gprs_m8, prioridad_bt_gprs_m8, descripcion_bt_gprs_m8 & " - " & rs_tags_gprs.Fields("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m8 & ")", nom_cuenta_bt_gprs_m8, particion_bt_gprs_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_bt_gprs_m8, linea_bt_gprs_m8, Nothing)
                        End If
                    End If
                    If rs_deshabilita_est_gprs IsNot Nothing Then
                        ' A State above zero means the recordset is open. Only open recordsets are
                        ' closed.
                        If rs_deshabilita_est_gprs.State > 0 Then
                            rs_deshabilita_est_gprs.Close()
                        End If
                        rs_deshabilita_est_gprs = Nothing
                    End If
                Else
                    Try
                        temp_dat_id_m8(cuenta_bt_gprs_m8, nom_cuenta_bt_gprs_m8, particion_bt_gprs_m8, tipo_bt_gprs_m8, prioridad_bt_gprs_m8, codigo_bt_gprs_m8 & " - (" & canal_bt_gprs_m8 & ")", descripcion_bt_gprs_m8 & " - (" & us_zn_bt_gprs_m8 & ")", num_part_bt_gprs_m8, num_est_bt_gprs_m8, "", procedimiento_bt_gprs_m8, receptor_bt_gprs_m8, linea_bt_gprs_m8, "", Nothing)
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servidor - Module2.8 - BastronGprs TempId")
                    End Try
                End If
                If rs_deshabilita_est_gprs IsNot Nothing Then
                    If rs_deshabilita_est_gprs.State > 0 Then
                        rs_deshabilita_est_gprs.Close()
                    End If
                    rs_deshabilita_est_gprs = Nothing
                End If
            Else
                ' This inner Try logs a failed queue insert for an unknown tag under its own
                ' label. Execution then continues, so the tag recordset is still closed
                ' afterwards.
                Try
                    ' The tag is unknown, so the description carries only the user/zone: "desc -
                    ' (zone)".
                    temp_dat_id_m8(cuenta_bt_gprs_m8, nom_cuenta_bt_gprs_m8, particion_bt_gprs_m8, tipo_bt_gprs_m8, prioridad_bt_gprs_m8, codigo_bt_gprs_m8 & " - (" & canal_bt_gprs_m8 & ")", descripcion_bt_gprs_m8 & " - (" & us_zn_bt_gprs_m8 & ")", num_part_bt_gprs_m8, num_est_bt_gprs_m8, "", procedimiento_bt_gprs_m8, receptor_bt_gprs_m8, linea_bt_gprs_m8, "", Nothing)
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.8 - BastronGprs TempId")
                End Try
            End If

            If rs_tags_gprs IsNot Nothing Then
                If rs_tags_gprs.State > 0 Then
                    rs_tags_gprs.Close()
                End If
                rs_tags_gprs = Nothing
            End If

            Return True
        Catch ex As Exception
            ' Clears the legacy Err object and logs the account, partition and event details so
            ' the failed event can be traced.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.8 - GRPS Event" & cuenta_bt_gprs_m8 & " - " & nom_cuenta_bt_gprs_m8 & " num_part: " & num_part_bt_gprs_m8 & " codigo: " & codigo_bt_gprs_m8 & " particion:" & particion_bt_gprs_m8 & " descrip: " & descripcion_bt_gprs_m8)
            If rs_deshabilita_est_gprs IsNot Nothing Then
                If rs_deshabilita_est_gprs.State > 0 Then rs_deshabilita_est_gprs.Close()
            End If
            If rs_tags_gprs IsNot Nothing Then
                If rs_tags_gprs.State > 0 Then rs_tags_gprs.Close()
            End If
        End Try
        Return False
    End Function

End Module
