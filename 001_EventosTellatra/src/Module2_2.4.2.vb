' Turns one incoming GPRS event into a queued alarm, a message notice or a history record,
' depending on two table lookups. The event's tag is looked up in tag_gprs to get a name. A named
' tag is then checked against deshabilita_est by its station number. With no row there, the event
' is queued through temp_dat_id_m2 and a background thread sends the position details. With a row
' there, the event goes straight to history through hist_dat_id. Recordsets are read and closed
' inside the function, but the thread handle is kept in a shared module field.
Imports System.Threading
Partial Module Module2_2

    ''' <summary>
    ''' Returns True when the event reaches queue or history, including when inner queuing errors
    ''' are caught and logged. Any other exception is logged, the recordsets are closed and the
    ''' default False is returned.
    ''' </summary>
    Private Function baston_gprs(ByVal cuenta_bt_gprs_m2 As String, ByVal nom_cuenta_bt_gprs_m2 As String, ByVal num_part_bt_gprs_m2 As String, ByVal codigo_bt_gprs_m2 As String, ByVal us_zn_bt_gprs_m2 As String, ByVal tag_gprs_m2 As String, ByVal num_est_bt_gprs_m2 As String, ByVal tipo_bt_gprs_m2 As String, ByVal prioridad_bt_gprs_m2 As String, ByVal descripcion_bt_gprs_m2 As String, ByVal particion_bt_gprs_m2 As String, ByVal canal_bt_gprs_m2 As String, ByVal procedimiento_bt_gprs_m2 As String, ByVal receptor_bt_gprs_m2 As String, ByVal linea_bt_gprs_m2 As String, ByVal no_busca_zona_bt_gprs_m2 As String, ByVal fecha_g_bt_gprs_m2 As String, ByVal hora_g_bt_gprs_m2 As String, ByVal longitud_bt_gprs_m2 As String, ByVal latitud_bt_gprs_m2 As String) As Boolean
        Dim rs As New ADODB.Recordset, rs3 As ADODB.Recordset = Nothing
        Try

            ' Doubling single quotes keeps a tag containing an apostrophe inside the SQL string
            ' literal. Only the first matching row is used.
            rs.Open("select * from tag_gprs where  tag_gprs = '" & Replace(tag_gprs_m2, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            If rs.EOF = False Then
                ' A null or empty name is queued without a name, as an unknown tag is, and
                ' nothing is sent or written to history.
                If (IsDBNull(rs.Fields("nombre").Value) = False) And (rs.Fields("nombre").Value.ToString <> "") Then
                    rs3 = New ADODB.Recordset
                    ' The station number is matched as text. Only whether a row exists matters
                    ' here, not what it holds.
                    rs3.Open("select * from deshabilita_est where numero = '" & Replace(num_est_bt_gprs_m2, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                    If rs3.EOF Then

                        ' The tag name is spliced into the description. For example, codigo
                        ' "E120", canal "3", description "Panic", nombre "Gate" and zone "Z1" give
                        ' "E120 - (3)" and "Panic - Gate - (Z1)". The array order is what
                        ' temp_dat_id_m2 expects, and it ends with a Nothing element.
                        Call temp_dat_id_m2(New String() _
                            {cuenta_bt_gprs_m2, nom_cuenta_bt_gprs_m2, particion_bt_gprs_m2, tipo_bt_gprs_m2, prioridad_bt_gprs_m2, codigo_bt_gprs_m2 & " - (" & canal_bt_gprs_m2 & ")", descripcion_bt_gprs_m2 & " - " & rs.Fields("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m2 & ")", _
                             num_part_bt_gprs_m2, num_est_bt_gprs_m2, "", procedimiento_bt_gprs_m2, receptor_bt_gprs_m2, linea_bt_gprs_m2, "", Nothing})

                        ' The shared field is overwritten on every named, queued event, so it only
                        ' refers to the most recent sender thread. Earlier threads keep running on
                        ' their own.
                        thread_sms_whats = New Thread(AddressOf send_sms_msj_whats_group_gps)
                        ' The thread receives raw longitude, latitude, GPS date and time and the
                        ' tag name as one object array. The field order must match what
                        ' send_sms_msj_whats_group_gps reads.
                        thread_sms_whats.Start(New Object() {cuenta_bt_gprs_m2, num_part_bt_gprs_m2, nom_cuenta_bt_gprs_m2, tag_gprs_m2, longitud_bt_gprs_m2, latitud_bt_gprs_m2, fecha_g_bt_gprs_m2, hora_g_bt_gprs_m2, tipo_bt_gprs_m2, prioridad_bt_gprs_m2, codigo_bt_gprs_m2, descripcion_bt_gprs_m2, particion_bt_gprs_m2, us_zn_bt_gprs_m2, rs.Fields("nombre").Value.ToString, Nothing})

                    Else
                        ' Only the dispatch note changes with idioma; any value other than
                        ' "English" gets the Spanish text. hora_mon is prefixed to the note.
                        If idioma = "English" Then
                            ' The time and date are stamped from the local clock as 24-hour
                            ' "HH:mm:ss" and day-first "dd/MM/yyyy". The GPS date and time passed
                            ' in are not used here.
                            Call hist_dat_id(New String() _
                                {cuenta_bt_gprs_m2, num_part_bt_gprs_m2, codigo_bt_gprs_m2, tipo_bt_gprs_m2, prioridad_bt_gprs_m2, descripcion_bt_gprs_m2 & " - " & rs.Fields("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m2 & ")", _
                                 nom_cuenta_bt_gprs_m2, particion_bt_gprs_m2, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Automatic Dispatch System - No Procedure Selected Event", receptor_bt_gprs_m2, linea_bt_gprs_m2, Nothing}) 'Sistema de Despacho Automatico - No se selecciono ningun Procedimiento de Evento
                        Else
                            Call hist_dat_id(New String() _
                                {cuenta_bt_gprs_m2, num_part_bt_gprs_m2, codigo_bt_gprs_m2, tipo_bt_gprs_m2, prioridad_bt_gprs_m2, descripcion_bt_gprs_m2 & " - " & rs.Fields("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m2 & ")", _
                                 nom_cuenta_bt_gprs_m2, particion_bt_gprs_m2, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_bt_gprs_m2, linea_bt_gprs_m2, Nothing}) 'Sistema de Despacho Automatico - No se selecciono ningun Procedimiento de Evento
                        End If
                    End If
                    ' Releases the second recordset as soon as the named-tag branch is done, so it
                    ' is not held open while the outer recordset is still in use.
                    If (rs3 Is Nothing) = False Then
                        If rs3.State > 0 Then
                            rs3.Close()
                        End If
                        rs3 = Nothing
                    End If
                Else
                    ' The inner Try keeps a queuing failure for an unnamed tag from reaching the
                    ' outer handler. The error is logged under its own label and the function
                    ' still returns True.
                    Try
                        Call temp_dat_id_m2(New String() _
                            {cuenta_bt_gprs_m2, nom_cuenta_bt_gprs_m2, particion_bt_gprs_m2, tipo_bt_gprs_m2, prioridad_bt_gprs_m2, codigo_bt_gprs_m2 & " - (" & canal_bt_gprs_m2 & ")", descripcion_bt_gprs_m2 & " - (" & us_zn_bt_gprs_m2 & ")", _
                                num_part_bt_gprs_m2, num_est_bt_gprs_m2, "", procedimiento_bt_gprs_m2, receptor_bt_gprs_m2, linea_bt_gprs_m2, "", Nothing})
                    Catch ex As Exception
                        Err.Clear()
                        Call errors_log(ex.Message, "Servidor - Module2.2 - BastronGprs TempId")
                    End Try
                End If
                If (rs3 Is Nothing) = False Then
                    If rs3.State > 0 Then
                        rs3.Close()
                    End If
                    rs3 = Nothing
                End If
            Else
                ' Same queuing as for an unnamed tag: a tag with no row in tag_gprs is still
                ' passed on, just without a name.
                Try

                    Call temp_dat_id_m2(New String() _
                            {cuenta_bt_gprs_m2, nom_cuenta_bt_gprs_m2, particion_bt_gprs_m2, tipo_bt_gprs_m2, prioridad_bt_gprs_m2, codigo_bt_gprs_m2 & " - (" & canal_bt_gprs_m2 & ")", descripcion_bt_gprs_m2 & " - (" & us_zn_bt_gprs_m2 & ")", _
                                num_part_bt_gprs_m2, num_est_bt_gprs_m2, "", procedimiento_bt_gprs_m2, receptor_bt_gprs_m2, linea_bt_gprs_m2, "", Nothing})

                Catch ex As Exception
                    Err.Clear()
                    Call errors_log(ex.Message, "Servidor - Module2.2 - BastronGprs TempId")
                End Try
            End If

            ' State greater than zero means the recordset is open, so Close is only called on an
            ' open one.
            If (rs Is Nothing) = False Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            ' True once the event is handled; a caught error returns False.
            Return True
        Catch ex As Exception
            Err.Clear()
            ' The log label carries the account, partition, code and description, so a failed
            ' event can be traced back to its source.
            Call errors_log(ex.Message, "Servidor - Module2.2 - GRPS Event" & cuenta_bt_gprs_m2 & " - " & nom_cuenta_bt_gprs_m2 & " num_part: " & num_part_bt_gprs_m2 & " codigo: " & codigo_bt_gprs_m2 & " particion:" & particion_bt_gprs_m2 & " descrip: " & descripcion_bt_gprs_m2)
            ' Either recordset may be Nothing or never opened, depending on where the exception
            ' occurred, so each is checked before Close.
            If (rs3 Is Nothing) = False Then
                If rs3.State > 0 Then rs3.Close()
            End If
            If (rs Is Nothing) = False Then
                If rs.State > 0 Then rs.Close()
            End If
        End Try
    End Function

End Module
