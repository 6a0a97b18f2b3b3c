Imports System.Threading
Imports ADODB

Partial Module Module2_6
    ''' <summary>
    ''' Shared at module level, so each alerting event overwrites it with a new thread; it only ever
    ''' refers to the most recently started alert thread.
    ''' </summary>
    Dim thread_sms_whats As Thread
    ''' <summary>
    ''' Returns True after cleanup, and the function's default value False when the outer Catch
    ''' logs an exception.
    ''' </summary>
    Private Function baston_gprs(cuenta_bt_gprs_m6 As String, nom_cuenta_bt_gprs_m6 As String, num_part_bt_gprs_m6 As String, codigo_bt_gprs_m6 As String, us_zn_bt_gprs_m6 As String, tag_gprs_m6 As String, num_est_bt_gprs_m6 As String, tipo_bt_gprs_m6 As String, prioridad_bt_gprs_m6 As String, descripcion_bt_gprs_m6 As String, particion_bt_gprs_m6 As String, canal_bt_gprs_m6 As String, procedimiento_bt_gprs_m6 As String, receptor_bt_gprs_m6 As String, linea_bt_gprs_m6 As String, no_busca_zona_bt_gprs_m6 As String, fecha_g_bt_gprs_m6 As String, hora_g_bt_gprs_m6 As String, longitud_bt_gprs_m6 As String, latitud_bt_gprs_m6 As String) As Boolean
        Dim rec_sc_gprs_des As Recordset = Nothing
        Dim rec_tag As Recordset = Nothing 'declara recordset
        Try
            rec_tag = New Recordset 'crea recordset
            ' Doubling single quotes keeps the tag inside the SQL string literal; the read-only
            ' cursor is only used to test for a row and read its nombre.
            rec_tag.Open("select * from tag_gprs where  tag = '" & Replace(tag_gprs_m6, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly) 'asigna valor a recordset

            If rec_tag.EOF = False Then

                ' And does not short-circuit, so ToString also runs on a DBNull name and yields an
                ' empty string. A known tag with a null or empty name is queued without a name, as
                ' an unknown tag is, with nothing alerted or written to history.
                If IsDBNull(rec_tag.Fields.Item("nombre").Value) = False And rec_tag.Fields.Item("nombre").Value.ToString <> "" Then

                    rec_sc_gprs_des = New Recordset
                    rec_sc_gprs_des.Open("select * from deshabilita_est where numero = '" & Replace(num_est_bt_gprs_m6, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    ' No row in deshabilita_est for the station number means the station is
                    ' enabled.
                    If rec_sc_gprs_des.EOF = True Then
                        ' The code gets the channel appended and the description gets the tag name
                        ' and user/zone. For example, code "E100", channel "2", description
                        ' "Ronda", name "Puerta Norte" and user/zone "3" give "E100 - (2)" and
                        ' "Ronda - Puerta Norte - (3)".
                        temp_dat_id_m6(cuenta_bt_gprs_m6, nom_cuenta_bt_gprs_m6, particion_bt_gprs_m6, tipo_bt_gprs_m6, prioridad_bt_gprs_m6, codigo_bt_gprs_m6 & " - (" & canal_bt_gprs_m6 & ")", descripcion_bt_gprs_m6 & " - " & rec_tag.Fields.Item("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m6 & ")", num_part_bt_gprs_m6, num_est_bt_gprs_m6, "", procedimiento_bt_gprs_m6, receptor_bt_gprs_m6, linea_bt_gprs_m6, "", Nothing)
                        ' Sixteen slots, indices 0 to 15, with the last left as Nothing; the
                        ' thread receives the whole array as its single Object argument.
                        Dim string_sms_whats_gprs As Object() = New Object(15) {cuenta_bt_gprs_m6, num_part_bt_gprs_m6, nom_cuenta_bt_gprs_m6, tag_gprs_m6, longitud_bt_gprs_m6, latitud_bt_gprs_m6, fecha_g_bt_gprs_m6, hora_g_bt_gprs_m6, tipo_bt_gprs_m6, prioridad_bt_gprs_m6, codigo_bt_gprs_m6, descripcion_bt_gprs_m6, particion_bt_gprs_m6, us_zn_bt_gprs_m6, rec_tag.Fields.Item("nombre").Value.ToString, Nothing}
                        ' The alert runs on its own thread after the event is queued, so sending
                        ' the SMS or WhatsApp message does not delay this function's return.
                        thread_sms_whats = New System.Threading.Thread(New System.Threading.ParameterizedThreadStart(AddressOf send_sms_msj_whats_group_gps))
                        thread_sms_whats.Start(string_sms_whats_gprs)
                    Else
                        ' For a disabled station, only a history entry is written, with the event
                        ' marked as auto-dispatched; any idioma other than "English" gets the
                        ' Spanish text.
                        If idioma = "English" Then
                            ' Fourteen slots, indices 0 to 13. Time precedes date, both formatted
                            ' from the current local time, and hora_mon is prefixed to the
                            ' dispatch note.
                            Dim array_hist As String() = New String(13) {cuenta_bt_gprs_m6, num_part_bt_gprs_m6, codigo_bt_gprs_m6, tipo_bt_gprs_m6, prioridad_bt_gprs_m6, descripcion_bt_gprs_m6 & " - " & rec_tag.Fields.Item("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m6 & ")", nom_cuenta_bt_gprs_m6, particion_bt_gprs_m6, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Automatic Dispatch System - No Procedure Selected Event", receptor_bt_gprs_m6, linea_bt_gprs_m6, Nothing}
                            hist_dat_id(array_hist)
                        Else
                            Dim array_hist As String() = New String(13) {cuenta_bt_gprs_m6, num_part_bt_gprs_m6, codigo_bt_gprs_m6, tipo_bt_gprs_m6, prioridad_bt_gprs_m6, descripcion_bt_gprs_m6 & " - " & rec_tag.Fields.Item("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m6 & ")", nom_cuenta_bt_gprs_m6, particion_bt_gprs_m6, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_bt_gprs_m6, linea_bt_gprs_m6, Nothing}
                            hist_dat_id(array_hist)
                        End If
                    End If
                    If Not rec_sc_gprs_des Is Nothing Then 'valida si existe recordset
                        If rec_sc_gprs_des.State > 0 Then 'valida si esta abierto
                            rec_sc_gprs_des.Close() 'cierra recordset
                        End If

                        rec_sc_gprs_des = Nothing 'limpia recordset
                    End If
                Else
                    Try
                        temp_dat_id_m6(cuenta_bt_gprs_m6, nom_cuenta_bt_gprs_m6, particion_bt_gprs_m6, tipo_bt_gprs_m6, prioridad_bt_gprs_m6, codigo_bt_gprs_m6 & " - (" & canal_bt_gprs_m6 & ")", descripcion_bt_gprs_m6 & " - (" & us_zn_bt_gprs_m6 & ")", num_part_bt_gprs_m6, num_est_bt_gprs_m6, "", procedimiento_bt_gprs_m6, receptor_bt_gprs_m6, linea_bt_gprs_m6, "", Nothing)
                    Catch er_6 As Exception
                        Err.Clear()
                        errors_log(er_6.Message, "Servidor - Module2.6 - BastronGprs TempId")
                    End Try
                End If
                If Not rec_sc_gprs_des Is Nothing Then 'valida si existe recordset
                    If rec_sc_gprs_des.State > 0 Then 'valida si esta abierto
                        rec_sc_gprs_des.Close() 'cierra recordset
                    End If

                    rec_sc_gprs_des = Nothing 'limpia recordset
                End If
            Else
                ' An unknown tag is still queued, but without a tag name. Its own Try logs a
                ' failure under a separate label, so the tag recordset below is still closed.
                Try
                    temp_dat_id_m6(cuenta_bt_gprs_m6, nom_cuenta_bt_gprs_m6, particion_bt_gprs_m6, tipo_bt_gprs_m6, prioridad_bt_gprs_m6, codigo_bt_gprs_m6 & " - (" & canal_bt_gprs_m6 & ")", descripcion_bt_gprs_m6 & " - (" & us_zn_bt_gprs_m6 & ")", num_part_bt_gprs_m6, num_est_bt_gprs_m6, "", procedimiento_bt_gprs_m6, receptor_bt_gprs_m6, linea_bt_gprs_m6, "", Nothing)
                Catch er_6 As Exception
                    Err.Clear()
                    errors_log(er_6.Message, "Servidor - Module2.6 - BastronGprs TempId")
                End Try
            End If

            If Not rec_tag Is Nothing Then 'valida si existe recordset
                ' A State above zero means the recordset is open; closing an already closed
                ' recordset would raise an error.
                If rec_tag.State > 0 Then 'valida si esta abierto
                    rec_tag.Close() 'cierra recordset
                End If

                rec_tag = Nothing 'limpia recordset
            End If
            Return True
        Catch er_mod2_6 As Exception
            Err.Clear()
            ' The log label carries the account, partition, code and description, so a failed
            ' event can be traced back to its source.
            errors_log(er_mod2_6.Message, "Servidor - Module2.6 - GRPS Event" & cuenta_bt_gprs_m6 & " - " & nom_cuenta_bt_gprs_m6 & " num_part: " & num_part_bt_gprs_m6 & " codigo: " & codigo_bt_gprs_m6 & " particion:" & particion_bt_gprs_m6 & " descrip: " & descripcion_bt_gprs_m6)
            If Not rec_sc_gprs_des Is Nothing Then 'valida si existe recordset
                If rec_sc_gprs_des.State > 0 Then rec_sc_gprs_des.Close() 'cierra recordset
            End If
            If Not rec_tag Is Nothing Then 'valida si existe recordset
                If rec_tag.State > 0 Then rec_tag.Close() 'cierra recordset
            End If
        End Try

    End Function

End Module
