Imports System.Threading
Imports System.Net.Mail
Imports System.IO.Ports
Imports System.Security.Cryptography
Partial Module Module2_2

    ''' <summary>
    ''' Handles one GPS panic-button event by reading its tag row from tag_gprs and branching on
    ''' what it finds. An unknown tag does nothing, and a tag with a null or empty nombre is queued
    ''' through temp_dat_id_m2 without a name and without alerts. A named tag is then checked
    ''' against deshabilita_est for its station number. If no row matches, the event is queued with
    ''' the name and the alert data goes to send_sms_msj_whats_group_gps on a new thread; if a row
    ''' matches, the event goes to hist_dat_id instead. Every call reassigns thread_sms_whats, and
    ''' earlier threads keep running.
    ''' </summary>
    Dim thread_sms_whats As Thread

    ''' <summary>
    ''' Returns True once the event is handled and False after a caught exception.
    ''' </summary>
    Private Function baston_gprs(ByVal cuenta_bt_gprs_m2 As String, ByVal nom_cuenta_bt_gprs_m2 As String, ByVal num_part_bt_gprs_m2 As String, ByVal codigo_bt_gprs_m2 As String, ByVal us_zn_bt_gprs_m2 As String, ByVal tag_gprs_m2 As String, ByVal num_est_bt_gprs_m2 As String, ByVal tipo_bt_gprs_m2 As String, ByVal prioridad_bt_gprs_m2 As String, ByVal descripcion_bt_gprs_m2 As String, ByVal particion_bt_gprs_m2 As String, ByVal canal_bt_gprs_m2 As String, ByVal procedimiento_bt_gprs_m2 As String, ByVal receptor_bt_gprs_m2 As String, ByVal linea_bt_gprs_m2 As String, ByVal no_busca_zona_bt_gprs_m2 As String, ByVal fecha_g_bt_gprs_m2 As String, ByVal hora_g_bt_gprs_m2 As String, ByVal longitud_bt_gprs_m2 As String, ByVal latitud_bt_gprs_m2 As String) As Boolean
        Dim bmtags1_m2 As New ADODB.Recordset
        Dim bmest4_m2 As ADODB.Recordset = Nothing
        Try
            ' Single quotes are doubled before being placed in the SQL, so a tag AB'C is searched
            ' as 'AB''C'.
            bmtags1_m2.Open("select * from tag_gprs where  tag = '" & Replace(tag_gprs_m2, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If bmtags1_m2.EOF Then
            Else
                ' Both tests must pass, so a tag whose nombre is null or blank takes the unnamed
                ' branch below.
                If Not IsDBNull(bmtags1_m2.Fields.Item("nombre").Value) And bmtags1_m2.Fields.Item("nombre").Value.ToString <> "" Then
                    bmest4_m2 = New ADODB.Recordset
                    ' The station counts as enabled only when deshabilita_est has no row for its
                    ' number.
                    bmest4_m2.Open("select * from deshabilita_est where numero = '" & Replace(num_est_bt_gprs_m2, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If bmest4_m2.EOF Then

                        ' With code E120, channel 3, description Panic, name Unit 4 and zone 7,
                        ' this queues "E120 - (3)" and "Panic - Unit 4 - (7)".
                        temp_dat_id_m2(cuenta_bt_gprs_m2, nom_cuenta_bt_gprs_m2, particion_bt_gprs_m2, tipo_bt_gprs_m2, prioridad_bt_gprs_m2, codigo_bt_gprs_m2 & " - " & "(" & canal_bt_gprs_m2 & ")", descripcion_bt_gprs_m2 & " - " & bmtags1_m2.Fields.Item("nombre").Value.ToString & " - " & "(" & us_zn_bt_gprs_m2 & ")", num_part_bt_gprs_m2,
                      num_est_bt_gprs_m2, "", procedimiento_bt_gprs_m2, receptor_bt_gprs_m2, linea_bt_gprs_m2, "", Nothing)

                        ' Bound 15 gives 16 slots, 0 to 15; only 0 to 14 are filled, and 15 stays
                        ' Nothing.
                        Dim param_array_sms_wha_zn_gps_gprs_tx(15) As Object
                        param_array_sms_wha_zn_gps_gprs_tx(0) = cuenta_bt_gprs_m2
                        param_array_sms_wha_zn_gps_gprs_tx(1) = num_part_bt_gprs_m2
                        param_array_sms_wha_zn_gps_gprs_tx(2) = nom_cuenta_bt_gprs_m2
                        param_array_sms_wha_zn_gps_gprs_tx(3) = tag_gprs_m2
                        param_array_sms_wha_zn_gps_gprs_tx(4) = longitud_bt_gprs_m2
                        param_array_sms_wha_zn_gps_gprs_tx(5) = latitud_bt_gprs_m2
                        param_array_sms_wha_zn_gps_gprs_tx(6) = fecha_g_bt_gprs_m2
                        param_array_sms_wha_zn_gps_gprs_tx(7) = hora_g_bt_gprs_m2
                        param_array_sms_wha_zn_gps_gprs_tx(8) = tipo_bt_gprs_m2
                        param_array_sms_wha_zn_gps_gprs_tx(9) = prioridad_bt_gprs_m2
                        param_array_sms_wha_zn_gps_gprs_tx(10) = codigo_bt_gprs_m2
                        param_array_sms_wha_zn_gps_gprs_tx(11) = descripcion_bt_gprs_m2
                        param_array_sms_wha_zn_gps_gprs_tx(12) = particion_bt_gprs_m2
                        param_array_sms_wha_zn_gps_gprs_tx(13) = us_zn_bt_gprs_m2
                        ' The name is copied out as a String, so the worker does not depend on
                        ' bmtags1_m2, which may already be closed below when the thread runs.
                        param_array_sms_wha_zn_gps_gprs_tx(14) = bmtags1_m2.Fields.Item("nombre").Value.ToString

                        ' The target takes one Object argument, and Start passes the whole array
                        ' as that argument.
                        thread_sms_whats = New Threading.Thread(AddressOf send_sms_msj_whats_group_gps)
                        thread_sms_whats.Start(param_array_sms_wha_zn_gps_gprs_tx)

                    Else

                        ' Any idioma other than exactly "English" writes the Spanish text.
                        If idioma = "English" Then

                            ' Time and date are stamped at processing time as 24-hour HH:mm:ss and
                            ' dd/MM/yyyy, not taken from the GPS fecha and hora.
                            hist_dat_id(cuenta_bt_gprs_m2, num_part_bt_gprs_m2, codigo_bt_gprs_m2, tipo_bt_gprs_m2, prioridad_bt_gprs_m2, descripcion_bt_gprs_m2 & " - " & bmtags1_m2.Fields.Item("nombre").Value.ToString & " - " & "(" & us_zn_bt_gprs_m2 & ")", nom_cuenta_bt_gprs_m2, particion_bt_gprs_m2, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " " & "Automatic Dispatch System - No Procedure Selected Event", receptor_bt_gprs_m2, linea_bt_gprs_m2, Nothing)


                        Else

                            hist_dat_id(cuenta_bt_gprs_m2, num_part_bt_gprs_m2, codigo_bt_gprs_m2, tipo_bt_gprs_m2, prioridad_bt_gprs_m2, descripcion_bt_gprs_m2 & " - " & bmtags1_m2.Fields.Item("nombre").Value.ToString & " - " & "(" & us_zn_bt_gprs_m2 & ")", nom_cuenta_bt_gprs_m2, particion_bt_gprs_m2, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " " & "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_bt_gprs_m2, linea_bt_gprs_m2, Nothing)

                        End If

                    End If
                    ' A State above zero means the recordset is still open. It is released before
                    ' the next event rather than left for the garbage collector.
                    If Not bmest4_m2 Is Nothing Then
                        If bmest4_m2.State > 0 Then
                            bmest4_m2.Close()
                        End If
                        bmest4_m2 = Nothing
                    End If

                    If Not bmest4_m2 Is Nothing Then
                        If bmest4_m2.State > 0 Then
                            bmest4_m2.Close()
                        End If
                        bmest4_m2 = Nothing
                    End If
                Else
                    ' This call has its own handler, so a failure here is logged under its own
                    ' label and bmtags1_m2 is still closed afterwards.
                    Try
                        temp_dat_id_m2(cuenta_bt_gprs_m2, nom_cuenta_bt_gprs_m2, particion_bt_gprs_m2, tipo_bt_gprs_m2, prioridad_bt_gprs_m2, codigo_bt_gprs_m2 & " - " & "(" & canal_bt_gprs_m2 & ")", descripcion_bt_gprs_m2 & " - " & "(" & us_zn_bt_gprs_m2 & ")", num_part_bt_gprs_m2,
                      num_est_bt_gprs_m2, "", procedimiento_bt_gprs_m2, receptor_bt_gprs_m2, linea_bt_gprs_m2, "", Nothing)
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servidor - Module2.2 - BastronGprs TempId")
                    End Try
                End If
            End If
            If Not bmtags1_m2 Is Nothing Then
                If bmtags1_m2.State > 0 Then
                    bmtags1_m2.Close()
                End If
                bmtags1_m2 = Nothing
            End If


            Return True
        Catch ex As Exception
            Err.Clear()
            ' The log text carries the account, partition, code and description, so a failed event
            ' can be identified from the log alone.
            errors_log(ex.Message, "Servidor - Module2.2 - GRPS Event" & cuenta_bt_gprs_m2 & " - " & nom_cuenta_bt_gprs_m2 & " num_part: " & num_part_bt_gprs_m2 & " codigo: " & codigo_bt_gprs_m2 & " particion:" & particion_bt_gprs_m2 & " descrip: " & descripcion_bt_gprs_m2)
            If Not bmest4_m2 Is Nothing Then
                If bmest4_m2.State > 0 Then bmest4_m2.Close()
            End If
            If Not bmtags1_m2 Is Nothing Then
                If bmtags1_m2.State > 0 Then bmtags1_m2.Close()
            End If
        End Try
    End Function

End Module
