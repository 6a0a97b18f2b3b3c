' Handles one GPS panic-button event by matching its tag against the tag_gprs table and choosing
' where the event goes. A tag with a stored owner name, on a station with no deshabilita_est row,
' is queued through temp_dat_id_m8 with the name added, and its details go to a new background
' thread for message sending. If the station has such a row, the event goes straight to history
' through hist_dat_id_m8 with an automatic-dispatch note instead. Unknown tags and tags without a
' name are queued without a name. Both ADODB recordsets use the module connection dbs and are
' closed before returning, on success or in the catch block.
Imports System.Threading

Partial Module Module2_8


    ''' <summary>
    ''' Looks up the owner of a GPS panic-button tag. It returns True once the event is handled, and
    ''' False after a logged exception.
    ''' </summary>
    Private Function baston_gprs(ByVal cuenta_bt_gprs_m8 As String, ByVal nom_cuenta_bt_gprs_m8 As String, ByVal num_part_bt_gprs_m8 As String, ByVal codigo_bt_gprs_m8 As String, ByVal us_zn_bt_gprs_m8 As String, ByVal tag_gprs_m8 As String, ByVal num_est_bt_gprs_m8 As String, ByVal tipo_bt_gprs_m8 As String, ByVal prioridad_bt_gprs_m8 As String, ByVal descripcion_bt_gprs_m8 As String, ByVal particion_bt_gprs_m8 As String, ByVal canal_bt_gprs_m8 As String, ByVal procedimiento_bt_gprs_m8 As String, ByVal receptor_bt_gprs_m8 As String, ByVal linea_bt_gprs_m8 As String, ByVal no_busca_zona_bt_gprs_m8 As String, ByVal fecha_g_bt_gprs_m8 As String, ByVal hora_g_bt_gprs_m8 As String, ByVal longitud_bt_gprs_m8 As String, ByVal latitud_bt_gprs_m8 As String) As Boolean
        Dim rs_rev_habili As ADODB.Recordset
        Dim rs_bt_gprs = New ADODB.Recordset
        Try
            ' Single quotes in the tag are doubled so the value stays inside the SQL string
            ' literal. Only the first matching row is used, read through EOF and its nombre field.
            rs_bt_gprs.Open("select * from tag_gprs where  tag_gprs = '" & Replace(tag_gprs_m8, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs_bt_gprs.EOF = False Then
                ' For a known tag with a null or empty owner name, the event is queued without a
                ' name, as for an unknown tag, and not written to history.
                If IsDBNull(rs_bt_gprs.Fields("nombre").Value) = False And (rs_bt_gprs.Fields("nombre").Value).ToString <> "" Then
                    rs_rev_habili = New ADODB.Recordset
                    ' A deshabilita_est row for this station number moves the event from the live
                    ' queue to history. No row means the station is active.
                    rs_rev_habili.Open("select * from deshabilita_est where numero = '" & Replace(num_est_bt_gprs_m8, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rs_rev_habili.EOF = True Then
                        ' The code carries the channel, so code 100 on channel 3 becomes "100 -
                        ' (3)". The description becomes "description - owner - (user/zone)". An
                        ' exception here reaches the outer catch, so the function returns False,
                        ' unlike the no-name branches.
                        temp_dat_id_m8(cuenta_bt_gprs_m8, nom_cuenta_bt_gprs_m8, particion_bt_gprs_m8, tipo_bt_gprs_m8, prioridad_bt_gprs_m8, codigo_bt_gprs_m8 & " - (" & canal_bt_gprs_m8 & ")", descripcion_bt_gprs_m8 & " - " & (rs_bt_gprs.Fields("nombre").Value).ToString & " - (" & us_zn_bt_gprs_m8 & ")", num_part_bt_gprs_m8, num_est_bt_gprs_m8, "", procedimiento_bt_gprs_m8, receptor_bt_gprs_m8, linea_bt_gprs_m8, "", Nothing)
                        ' An upper bound of 15 gives sixteen slots, 0 to 15, and slot 15 stays
                        ' Nothing. The array is passed whole as the thread's start argument, so
                        ' each index is the position the receiving method sees.
                        Dim dato_enviar_tag(15) As Object
                        dato_enviar_tag(0) = cuenta_bt_gprs_m8
                        dato_enviar_tag(1) = num_part_bt_gprs_m8
                        dato_enviar_tag(2) = nom_cuenta_bt_gprs_m8
                        dato_enviar_tag(3) = tag_gprs_m8
                        dato_enviar_tag(4) = longitud_bt_gprs_m8
                        dato_enviar_tag(5) = latitud_bt_gprs_m8
                        dato_enviar_tag(6) = fecha_g_bt_gprs_m8
                        dato_enviar_tag(7) = hora_g_bt_gprs_m8
                        dato_enviar_tag(8) = tipo_bt_gprs_m8
                        dato_enviar_tag(9) = prioridad_bt_gprs_m8
                        dato_enviar_tag(10) = codigo_bt_gprs_m8
                        dato_enviar_tag(11) = descripcion_bt_gprs_m8
                        dato_enviar_tag(12) = particion_bt_gprs_m8
                        dato_enviar_tag(13) = us_zn_bt_gprs_m8
                        ' The name is turned into a string while the recordset is still open, so
                        ' closing the recordset later does not affect what the thread gets.
                        dato_enviar_tag(14) = (rs_bt_gprs.Fields("nombre").Value).ToString
                        ' The shared field is reassigned on every call and the thread is never
                        ' joined. The function returns while sending continues, and each call
                        ' builds its own array, so threads share none of this data.
                        thread_sms_whats = New Thread(AddressOf send_sms_msj_whats_group_gps)
                        thread_sms_whats.Start(dato_enviar_tag)

                    Else
                        ' Only the exact value "English" picks English text, and any other value
                        ' gives Spanish. Both branches stamp the local time of the call as
                        ' HH:mm:ss and dd/MM/yyyy, not the GPS date and time parameters.
                        If idioma = "English" Then
                            hist_dat_id_m8(cuenta_bt_gprs_m8, num_part_bt_gprs_m8, codigo_bt_gprs_m8, tipo_bt_gprs_m8, prioridad_bt_gprs_m8, descripcion_bt_gprs_m8 & " - " & (rs_bt_gprs.Fields("nombre").Value).ToString & " - (" & us_zn_bt_gprs_m8 & ")", nom_cuenta_bt_gprs_m8, particion_bt_gprs_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Automatic Dispatch System - No Procedure Selected Event", receptor_bt_gprs_m8, linea_bt_gprs_m8, Nothing)
                        Else
                            hist_dat_id_m8(cuenta_bt_gprs_m8, num_part_bt_gprs_m8, codigo_bt_gprs_m8, tipo_bt_gprs_m8, prioridad_bt_gprs_m8, descripcion_bt_gprs_m8 & " - " & (rs_bt_gprs.Fields("nombre").Value).ToString & " - (" & us_zn_bt_gprs_m8 & ")", nom_cuenta_bt_gprs_m8, particion_bt_gprs_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_bt_gprs_m8, linea_bt_gprs_m8, Nothing)
                        End If

                    End If
                    ' The recordset is closed only when State is nonzero (open) and is then
                    ' released.
                    If rs_rev_habili IsNot Nothing Then

                        If rs_rev_habili.State > 0 Then

                            rs_rev_habili.Close()

                        End If

                        rs_rev_habili = Nothing

                    End If

                Else
                    ' A failure to queue the unnamed event is logged here, and the function still
                    ' returns True.
                    Try
                        temp_dat_id_m8(cuenta_bt_gprs_m8, nom_cuenta_bt_gprs_m8, particion_bt_gprs_m8, tipo_bt_gprs_m8, prioridad_bt_gprs_m8, codigo_bt_gprs_m8 & " - (" & canal_bt_gprs_m8 & ")", descripcion_bt_gprs_m8 & " - (" & us_zn_bt_gprs_m8 & ")", num_part_bt_gprs_m8, num_est_bt_gprs_m8, "", procedimiento_bt_gprs_m8, receptor_bt_gprs_m8, linea_bt_gprs_m8, "", Nothing)
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servidor - Module2.8 - BastronGprs TempId")
                    End Try
                End If
                If rs_rev_habili IsNot Nothing Then

                    If rs_rev_habili.State > 0 Then

                        rs_rev_habili.Close()

                    End If

                    rs_rev_habili = Nothing

                End If
            Else
                ' An unknown tag takes the same unnamed queue call, with its own catch, as a found
                ' tag without a name.
                Try
                    temp_dat_id_m8(cuenta_bt_gprs_m8, nom_cuenta_bt_gprs_m8, particion_bt_gprs_m8, tipo_bt_gprs_m8, prioridad_bt_gprs_m8, codigo_bt_gprs_m8 & " - (" & canal_bt_gprs_m8 & ")", descripcion_bt_gprs_m8 & " - (" & us_zn_bt_gprs_m8 & ")", num_part_bt_gprs_m8, num_est_bt_gprs_m8, "", procedimiento_bt_gprs_m8, receptor_bt_gprs_m8, linea_bt_gprs_m8, "", Nothing)
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.8 - BastronGprs TempId")
                End Try

            End If
            If rs_bt_gprs IsNot Nothing Then

                If rs_bt_gprs.State > 0 Then

                    rs_bt_gprs.Close()

                End If

                rs_bt_gprs = Nothing

            End If
            ' True is also reached when an inner queue call failed and was only logged.
            Return True
        Catch ex As Exception
            Err.Clear()
            ' The log text carries the account, name, partition number, code, partition and
            ' description to identify the failing event. After the catch, the function ends
            ' without Return and yields the default False.
            errors_log(ex.Message, "Servidor - Module2.8 - GRPS Event" & cuenta_bt_gprs_m8 & " - " & nom_cuenta_bt_gprs_m8 & " num_part: " & num_part_bt_gprs_m8 & " codigo: " & codigo_bt_gprs_m8 & " particion:" & particion_bt_gprs_m8 & " descrip: " & descripcion_bt_gprs_m8)
            ' Whichever recordsets were open at the point of failure are closed, but they are not
            ' set to Nothing here.
            If rs_rev_habili IsNot Nothing Then
                If rs_rev_habili.State > 0 Then rs_rev_habili.Close()
            End If
            If rs_bt_gprs IsNot Nothing Then
                If rs_bt_gprs.State > 0 Then rs_bt_gprs.Close()
            End If
        End Try

    End Function
End Module
