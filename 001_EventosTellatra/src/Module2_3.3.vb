Imports System.Threading

Partial Module Module2_3

    ''' <summary>
    ''' Holds only the most recent notification thread: each call to baston_gprs replaces the
    ''' reference, and earlier threads keep running on their own.
    ''' </summary>
    Private thread_sms_whats As Thread

    ''' <summary>
    ''' Returns True when it finishes normally. When an exception is caught, the Catch path reaches
    ''' End Function and returns the Boolean default False.
    ''' </summary>
    Private Function baston_gprs(cuenta_bt_gprs_m3 As String, nom_cuenta_bt_gprs_m3 As String, num_part_bt_gprs_m3 As String, codigo_bt_gprs_m3 As String, us_zn_bt_gprs_m3 As String, tag_gprs_m3 As String, num_est_bt_gprs_m3 As String, tipo_bt_gprs_m3 As String, prioridad_bt_gprs_m3 As String, descripcion_bt_gprs_m3 As String, particion_bt_gprs_m3 As String, canal_bt_gprs_m3 As String, procedimiento_bt_gprs_m3 As String, receptor_bt_gprs_m3 As String, linea_bt_gprs_m3 As String, no_busca_zona_bt_gprs_m3 As String, fecha_g_bt_gprs_m3 As String, hora_g_bt_gprs_m3 As String, longitud_bt_gprs_m3 As String, latitud_bt_gprs_m3 As String) As Boolean
        Dim MLR_1 As New ADODB.Recordset,
            dos1 As ADODB.Recordset = Nothing
        Try

            ' Looks up the device tag. Single quotes are doubled so the value stays inside the SQL
            ' literal, for example O'Neil becomes O''Neil.
            MLR_1.Open("select * from tag_gprs where  tag = '" & Replace(tag_gprs_m3, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' A tag with no matching row goes to the Else branch and is queued without a name.
            If Not MLR_1.EOF Then

                ' A row whose nombre is null or empty is queued without a name, as an unknown tag
                ' is.
                If Not IsDBNull(MLR_1.Fields("nombre").Value) And MLR_1.Fields("nombre").Value.ToString <> "" Then
                    dos1 = New ADODB.Recordset
                    ' Any row for this station number in deshabilita_est marks the station as
                    ' disabled and sends the event to the history log instead of the operator
                    ' queue.
                    dos1.Open("select * from deshabilita_est where numero = '" & Replace(num_est_bt_gprs_m3, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If dos1.EOF Then
                        ' Queues the event for operators with the code and channel joined, for
                        ' example "E120" and "3" give "E120 - (3)". The description gets the tag
                        ' name and user or zone, for example "Panic - Unit7 - (5)".
                        Call temp_dat_id_m3({cuenta_bt_gprs_m3, nom_cuenta_bt_gprs_m3, particion_bt_gprs_m3, tipo_bt_gprs_m3, prioridad_bt_gprs_m3, codigo_bt_gprs_m3 & " - (" & canal_bt_gprs_m3 & ")",
                                        descripcion_bt_gprs_m3 & " - " & MLR_1.Fields("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m3 & ")", num_part_bt_gprs_m3, num_est_bt_gprs_m3, "", procedimiento_bt_gprs_m3, receptor_bt_gprs_m3, linea_bt_gprs_m3, "", Nothing})
                        ' Carries the raw GPS position, date and time to the notification thread,
                        ' with the tag name added after the event fields.
                        Dim SMS_trdv() As Object = {cuenta_bt_gprs_m3, num_part_bt_gprs_m3, nom_cuenta_bt_gprs_m3, tag_gprs_m3, longitud_bt_gprs_m3, latitud_bt_gprs_m3, fecha_g_bt_gprs_m3, hora_g_bt_gprs_m3, tipo_bt_gprs_m3, prioridad_bt_gprs_m3, codigo_bt_gprs_m3, descripcion_bt_gprs_m3, particion_bt_gprs_m3, us_zn_bt_gprs_m3, MLR_1.Fields("nombre").Value.ToString, Nothing}
                        thread_sms_whats = New Thread(AddressOf send_sms_msj_whats_group_gps)
                        ' Runs the notification in the background, so this method returns without
                        ' waiting for it.
                        thread_sms_whats.Start(SMS_trdv)
                    Else
                        ' The language setting only picks the dispatch text. Both branches write
                        ' the same fields with the current local time and date.
                        If idioma = "English" Then
                            Call hist_dat_id({cuenta_bt_gprs_m3, num_part_bt_gprs_m3, codigo_bt_gprs_m3, tipo_bt_gprs_m3, prioridad_bt_gprs_m3, descripcion_bt_gprs_m3 & " - " & MLR_1.Fields("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m3 & ")", nom_cuenta_bt_gprs_m3, particion_bt_gprs_m3, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Automatic Dispatch System - No Procedure Selected Event", receptor_bt_gprs_m3, linea_bt_gprs_m3, Nothing})
                        Else
                            Call hist_dat_id({cuenta_bt_gprs_m3, num_part_bt_gprs_m3, codigo_bt_gprs_m3, tipo_bt_gprs_m3, prioridad_bt_gprs_m3, descripcion_bt_gprs_m3 & " - " & MLR_1.Fields("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m3 & ")", nom_cuenta_bt_gprs_m3, particion_bt_gprs_m3, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_bt_gprs_m3, linea_bt_gprs_m3, Nothing})
                        End If
                    End If
                    If dos1 IsNot Nothing Then
                        ' A State above zero means the recordset is still open, so only then is
                        ' Close called.
                        If dos1.State > 0 Then
                            dos1.Close()
                        End If
                        dos1 = Nothing
                    End If
                Else
                    Try
                        Call temp_dat_id_m3({cuenta_bt_gprs_m3, nom_cuenta_bt_gprs_m3, particion_bt_gprs_m3, tipo_bt_gprs_m3, prioridad_bt_gprs_m3, codigo_bt_gprs_m3 & " - (" & canal_bt_gprs_m3 & ")",
                                        descripcion_bt_gprs_m3 & " - (" & us_zn_bt_gprs_m3 & ")", num_part_bt_gprs_m3, num_est_bt_gprs_m3, "", procedimiento_bt_gprs_m3, receptor_bt_gprs_m3, linea_bt_gprs_m3, "", Nothing})
                    Catch ex As Exception
                        Err.Clear()
                        Call errors_log(ex.Message, "Servidor - Module2.3 - BastronGprs TempId")
                    End Try
                End If

                If dos1 IsNot Nothing Then
                    If dos1.State > 0 Then
                        dos1.Close()
                    End If
                    dos1 = Nothing
                End If

            Else
                ' The inner Try logs a failure in queuing under its own label, and execution
                ' continues so MLR_1 is still closed afterwards.
                Try
                    Call temp_dat_id_m3({cuenta_bt_gprs_m3, nom_cuenta_bt_gprs_m3, particion_bt_gprs_m3, tipo_bt_gprs_m3, prioridad_bt_gprs_m3, codigo_bt_gprs_m3 & " - (" & canal_bt_gprs_m3 & ")",
                                    descripcion_bt_gprs_m3 & " - (" & us_zn_bt_gprs_m3 & ")", num_part_bt_gprs_m3, num_est_bt_gprs_m3, "", procedimiento_bt_gprs_m3, receptor_bt_gprs_m3, linea_bt_gprs_m3, "", Nothing})
                Catch ex As Exception
                    Err.Clear()
                    Call errors_log(ex.Message, "Servidor - Module2.3 - BastronGprs TempId")
                End Try
            End If

            If MLR_1 IsNot Nothing Then
                If MLR_1.State > 0 Then
                    MLR_1.Close()
                End If
                MLR_1 = Nothing
            End If
            Return True
        Catch ex As Exception
            Err.Clear()
            ' Writes the account, partition, code and description into the log message, so the
            ' failed event can be identified.
            Call errors_log(ex.Message, "Servidor - Module2.3 - GRPS Event" & cuenta_bt_gprs_m3 & " - " & nom_cuenta_bt_gprs_m3 & " num_part: " & num_part_bt_gprs_m3 & " codigo: " & codigo_bt_gprs_m3 & " particion:" & particion_bt_gprs_m3 & " descrip: " & descripcion_bt_gprs_m3)
            If dos1 IsNot Nothing Then
                If dos1.State > 0 Then dos1.Close()
            End If
            If MLR_1 IsNot Nothing Then
                If MLR_1.State > 0 Then MLR_1.Close()
            End If
        End Try
    End Function

End Module
