' Handles one GPRS event from a tag device: it looks the tag up in tag_gprs, checks the station
' number against deshabilita_est, and then takes one of three paths. A named tag on a station with
' no deshabilita_est row goes to temp_dat_id_m3 with the tag name in its description, and a
' background thread starts send_sms_msj_whats_group_gps. A named tag whose station has a row goes
' straight to hist_dat_id as an automatic dispatch. An unknown or unnamed tag goes to
' temp_dat_id_m3 without a name. All queries run on the shared dbs connection; idioma, hora_mon
' and the thread_sms_whats field are also shared module state.
Partial Module Module2_3

    'Event Log de Baston GPRS
    Private Function baston_gprs(ByVal cuenta_bt_gprs_m3 As String, ByVal nom_cuenta_bt_gprs_m3 As String, ByVal num_part_bt_gprs_m3 As String, ByVal codigo_bt_gprs_m3 As String, ByVal us_zn_bt_gprs_m3 As String, ByVal tag_gprs_m3 As String, ByVal num_est_bt_gprs_m3 As String, ByVal tipo_bt_gprs_m3 As String, ByVal prioridad_bt_gprs_m3 As String, ByVal descripcion_bt_gprs_m3 As String, ByVal particion_bt_gprs_m3 As String, ByVal canal_bt_gprs_m3 As String, ByVal procedimiento_bt_gprs_m3 As String, ByVal receptor_bt_gprs_m3 As String, ByVal linea_bt_gprs_m3 As String, ByVal no_busca_zona_bt_gprs_m3 As String, ByVal fecha_g_bt_gprs_m3 As String, ByVal hora_g_bt_gprs_m3 As String, ByVal longitud_bt_gprs_m3 As String, ByVal latitud_bt_gprs_m3 As String) As Boolean
        ' Starts as Nothing so the cleanup blocks and the outer Catch can test it even when no
        ' named tag was found and it was never opened.
        Dim rs_dh_gprs_m3 As ADODB.Recordset = Nothing
        Dim rec5_bt_gprs_m3 As New ADODB.Recordset 'ID de la cuenta que marco
        Try
            'funcion que se usa para la visualizacion y opciones en el id
            ' Quotes in the tag are doubled so the value cannot end the SQL string literal early.
            rec5_bt_gprs_m3.Open("select * from tag_gprs where " & " tag_gprs = '" & Replace(tag_gprs_m3, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            ' EOF means no row has this tag, so control skips to the outer Else and the event is
            ' forwarded without a tag name.
            If Not rec5_bt_gprs_m3.EOF Then
                ' A tag whose nombre is null or empty is queued without a name, as an unknown tag
                ' is, with no history and no alert.
                If (Not IsDBNull(rec5_bt_gprs_m3("nombre").Value)) And Not rec5_bt_gprs_m3("nombre").Value.ToString = "" Then

                    rs_dh_gprs_m3 = New ADODB.Recordset
                    ' Whether a row exists for this station number decides the path: no row sends
                    ' the event on live with alerts, and any row sends it to history instead.
                    rs_dh_gprs_m3.Open("select * from deshabilita_est " & "where numero = '" & Replace(num_est_bt_gprs_m3, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rs_dh_gprs_m3.EOF Then

                        ' The description joins three parts, so description "Panic", tag name
                        ' "Unit 4" and user/zone "7" become "Panic - Unit 4 - (7)". The code gets
                        ' the channel appended, as in "E120 - (2)".
                        temp_dat_id_m3({cuenta_bt_gprs_m3, nom_cuenta_bt_gprs_m3, particion_bt_gprs_m3, tipo_bt_gprs_m3, prioridad_bt_gprs_m3, codigo_bt_gprs_m3 & " - (" & canal_bt_gprs_m3 & ")", descripcion_bt_gprs_m3 & " - " & rec5_bt_gprs_m3("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m3 & ")", num_part_bt_gprs_m3, num_est_bt_gprs_m3, "", procedimiento_bt_gprs_m3, receptor_bt_gprs_m3, linea_bt_gprs_m3, "", Nothing})

                        ' The elements are positional. The tag name read from the row sits at
                        ' index 14, and a Nothing closes the array.
                        Dim sms_data As Object() = {cuenta_bt_gprs_m3, num_part_bt_gprs_m3, nom_cuenta_bt_gprs_m3, tag_gprs_m3, longitud_bt_gprs_m3, latitud_bt_gprs_m3, fecha_g_bt_gprs_m3, hora_g_bt_gprs_m3, tipo_bt_gprs_m3, prioridad_bt_gprs_m3, codigo_bt_gprs_m3, descripcion_bt_gprs_m3, particion_bt_gprs_m3, us_zn_bt_gprs_m3, rec5_bt_gprs_m3("nombre").Value.ToString, Nothing}
                        ' Each call overwrites the shared thread_sms_whats reference, so the field
                        ' holds only the most recent sender. Sending runs on that thread, so this
                        ' function returns without waiting for it.
                        thread_sms_whats = New System.Threading.Thread(New System.Threading.ParameterizedThreadStart(AddressOf send_sms_msj_whats_group_gps))
                        thread_sms_whats.Start(sms_data)

                    Else
                        ' idioma changes only the language of the dispatch note. The time and date
                        ' come from the current local clock, formatted as HH:mm:ss and dd/MM/yyyy,
                        ' not from the event's own fecha and hora.
                        If idioma = "English" Then
                            hist_dat_id({cuenta_bt_gprs_m3, num_part_bt_gprs_m3, codigo_bt_gprs_m3, tipo_bt_gprs_m3, prioridad_bt_gprs_m3, descripcion_bt_gprs_m3 & " - " & rec5_bt_gprs_m3("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m3 & ")", nom_cuenta_bt_gprs_m3, particion_bt_gprs_m3, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Automatic Dispatch System - No Procedure Selected Event", receptor_bt_gprs_m3, linea_bt_gprs_m3, Nothing})
                        Else
                            hist_dat_id({cuenta_bt_gprs_m3, num_part_bt_gprs_m3, codigo_bt_gprs_m3, tipo_bt_gprs_m3, prioridad_bt_gprs_m3, descripcion_bt_gprs_m3 & " - " & rec5_bt_gprs_m3("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m3 & ")", nom_cuenta_bt_gprs_m3, particion_bt_gprs_m3, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_bt_gprs_m3, linea_bt_gprs_m3, Nothing})
                        End If
                    End If

                    ' State above zero means the recordset is still open. It is closed and
                    ' released before leaving the named-tag branch.
                    If Not rs_dh_gprs_m3 Is Nothing Then
                        If rs_dh_gprs_m3.State > 0 Then
                            rs_dh_gprs_m3.Close()
                        End If
                        rs_dh_gprs_m3 = Nothing
                    End If

                Else
                    ' This inner Try keeps a failure in temp_dat_id_m3 from reaching the outer
                    ' Catch. The function still closes rec5 and returns True.
                    Try
                        temp_dat_id_m3({cuenta_bt_gprs_m3, nom_cuenta_bt_gprs_m3, particion_bt_gprs_m3, tipo_bt_gprs_m3, prioridad_bt_gprs_m3, codigo_bt_gprs_m3 & " - (" & canal_bt_gprs_m3 & ")", descripcion_bt_gprs_m3 & " - (" & us_zn_bt_gprs_m3 & ")", num_part_bt_gprs_m3, num_est_bt_gprs_m3, "", procedimiento_bt_gprs_m3, receptor_bt_gprs_m3, linea_bt_gprs_m3, "", Nothing})
                    Catch ex As Exception
                        Err.Clear()
                        ' The "TempId" context sets this log entry apart from the outer handler's
                        ' entry.
                        errors_log(ex.Message, "Servidor - Module2.3 - BastronGprs TempId")
                    End Try
                End If

                If Not rs_dh_gprs_m3 Is Nothing Then
                    If rs_dh_gprs_m3.State > 0 Then
                        rs_dh_gprs_m3.Close()
                    End If
                    rs_dh_gprs_m3 = Nothing
                End If
            Else
                Try
                    ' Same array as the unnamed-tag branch, so "Panic" with user/zone "7" becomes
                    ' "Panic - (7)".
                    temp_dat_id_m3({cuenta_bt_gprs_m3, nom_cuenta_bt_gprs_m3, particion_bt_gprs_m3, tipo_bt_gprs_m3, prioridad_bt_gprs_m3, codigo_bt_gprs_m3 & " - (" & canal_bt_gprs_m3 & ")", descripcion_bt_gprs_m3 & " - (" & us_zn_bt_gprs_m3 & ")", num_part_bt_gprs_m3, num_est_bt_gprs_m3, "", procedimiento_bt_gprs_m3, receptor_bt_gprs_m3, linea_bt_gprs_m3, "", Nothing})
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.3 - BastronGprs TempId")
                End Try
            End If

            ' Closes the tag recordset on every path that did not throw.
            If Not rec5_bt_gprs_m3 Is Nothing Then
                If rec5_bt_gprs_m3.State > 0 Then
                    rec5_bt_gprs_m3.Close()
                End If
                rec5_bt_gprs_m3 = Nothing
            End If

            ' Returns True here; after an exception the result stays False.
            baston_gprs = True
        Catch ex As Exception
            Err.Clear()
            ' The account, partition, code and description are added to the message so the failing
            ' event can be identified in the error log.
            errors_log(ex.Message, "Servidor - Module2.3 - GRPS Event" & cuenta_bt_gprs_m3 & " - " & nom_cuenta_bt_gprs_m3 & " num_part: " & num_part_bt_gprs_m3 & " codigo: " & codigo_bt_gprs_m3 & " particion:" & particion_bt_gprs_m3 & " descrip: " & descripcion_bt_gprs_m3)
            ' Either recordset may still be open when the exception is raised, so each one is
            ' checked and closed here.
            If Not rs_dh_gprs_m3 Is Nothing Then
                If rs_dh_gprs_m3.State > 0 Then rs_dh_gprs_m3.Close()
            End If
            If Not rec5_bt_gprs_m3 Is Nothing Then
                If rec5_bt_gprs_m3.State > 0 Then rec5_bt_gprs_m3.Close()
            End If
            'llenar la tabla de error_log
        End Try
    End Function
End Module
