Imports System.Threading
Partial Module Module2_9
    ''' <summary>
    ''' Handles a GPS panic event by looking up its tag and checking whether the station is
    ''' disabled. When the station is active, the event is queued for operators and notices are sent
    ''' on a background thread. When it is disabled, the event goes to history as auto-dispatched.
    ''' Events with an unknown tag are still queued, without a tag name. Errors are written to the
    ''' error log and never rethrown.
    ''' </summary>
    Dim thread_sms_whats As Thread
    ''' <summary>
    ''' All inputs are strings and are joined into the queued or logged text; only the tag and
    ''' station number are used in queries.
    ''' </summary>
    Private Function baston_gprs(ByVal cuenta_bt_gprs_m9 As String, ByVal nom_cuenta_bt_gprs_m9 As String _
                                 , ByVal num_part_bt_gprs_m9 As String, ByVal codigo_bt_gprs_m9 As String _
                                 , ByVal us_zn_bt_gprs_m9 As String, ByVal tag_gprs_m9 As String _
                                 , ByVal num_est_bt_gprs_m9 As String _
                                 , ByVal tipo_bt_gprs_m9 As String, ByVal prioridad_bt_gprs_m9 As String _
                                 , ByVal descripcion_bt_gprs_m9 As String, ByVal particion_bt_gprs_m9 As String _
                                 , ByVal canal_bt_gprs_m9 As String, ByVal procedimiento_bt_gprs_m9 As String _
                                 , ByVal receptor_bt_gprs_m9 As String, ByVal linea_bt_gprs_m9 As String _
                                 , ByVal no_busca_zona_bt_gprs_m9 As String, ByVal fecha_g_bt_gprs_m9 As String _
                                 , ByVal hora_g_bt_gprs_m9 As String, ByVal longitud_bt_gprs_m9 As String _
                                 , ByVal latitud_bt_gprs_m9 As String) As Boolean
        Dim rs_est_bt_gprs As ADODB.Recordset
        Dim rs_buscar_tag As ADODB.Recordset = Nothing
        Try
            rs_buscar_tag = New ADODB.Recordset
            ' Single quotes are doubled so the tag stays inside the SQL literal, e.g. O'Brien
            ' becomes O''Brien; the station query below does the same.
            rs_buscar_tag.Open("select * from tag_gprs where  tag = '" & Replace(tag_gprs_m9, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs_buscar_tag.EOF = False Then
                ' If the tag row has no name, the event is queued without a name, as an unknown
                ' tag is.
                If Not IsDBNull(rs_buscar_tag.Fields("nombre").Value) And rs_buscar_tag.Fields("nombre").Value.ToString <> "" Then
                    rs_est_bt_gprs = New ADODB.Recordset
                    rs_est_bt_gprs.Open("select * from deshabilita_est where numero = '" & Replace(num_est_bt_gprs_m9, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    ' No row in deshabilita_est for this station means it is active, so the event
                    ' goes to the operator queue; otherwise it is recorded as auto-dispatched.
                    If rs_est_bt_gprs.EOF = True Then
                        ' The channel is appended to the code and the tag name and user/zone to
                        ' the description, e.g. code "E120" with channel "3" becomes "E120 - (3)".
                        temp_dat_id_m9(cuenta_bt_gprs_m9, nom_cuenta_bt_gprs_m9, particion_bt_gprs_m9, tipo_bt_gprs_m9, prioridad_bt_gprs_m9, codigo_bt_gprs_m9 & " - (" & canal_bt_gprs_m9 & ")", descripcion_bt_gprs_m9 & " - " & rs_buscar_tag.Fields("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m9 & ")", num_part_bt_gprs_m9, num_est_bt_gprs_m9, "", procedimiento_bt_gprs_m9, receptor_bt_gprs_m9, linea_bt_gprs_m9, "", Nothing) 'receptor/linea
                        'envio de correo/sms
                        Dim arg_whatsapp_send_gps() As Object = New Object() {cuenta_bt_gprs_m9, num_part_bt_gprs_m9, nom_cuenta_bt_gprs_m9, tag_gprs_m9, longitud_bt_gprs_m9, latitud_bt_gprs_m9, fecha_g_bt_gprs_m9, hora_g_bt_gprs_m9, tipo_bt_gprs_m9, prioridad_bt_gprs_m9, codigo_bt_gprs_m9, descripcion_bt_gprs_m9, particion_bt_gprs_m9, us_zn_bt_gprs_m9, rs_buscar_tag.Fields("nombre").Value.ToString, Nothing}
                        ' The field holds only the newest thread and is overwritten on each call,
                        ' while earlier threads keep running; the array's element order is what
                        ' the started method reads.
                        thread_sms_whats = New Thread(New ParameterizedThreadStart(AddressOf send_sms_msj_whats_group_gps))
                        thread_sms_whats.Start(arg_whatsapp_send_gps)
                    Else
                        ' Time and date come from the local clock as HH:mm:ss and dd/MM/yyyy, and
                        ' the note is prefixed with hora_mon.
                        If idioma = "English" Then
                            hist_dat_id(cuenta_bt_gprs_m9, num_part_bt_gprs_m9, codigo_bt_gprs_m9, tipo_bt_gprs_m9, prioridad_bt_gprs_m9, descripcion_bt_gprs_m9 & " - " & rs_buscar_tag.Fields("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m9 & ")", nom_cuenta_bt_gprs_m9, particion_bt_gprs_m9, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Automatic Dispatch System - No Procedure Selected Event", receptor_bt_gprs_m9, linea_bt_gprs_m9, Nothing)
                        Else
                            hist_dat_id(cuenta_bt_gprs_m9, num_part_bt_gprs_m9, codigo_bt_gprs_m9, tipo_bt_gprs_m9, prioridad_bt_gprs_m9, descripcion_bt_gprs_m9 & " - " & rs_buscar_tag.Fields("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m9 & ")", nom_cuenta_bt_gprs_m9, particion_bt_gprs_m9, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_bt_gprs_m9, linea_bt_gprs_m9, Nothing)
                        End If
                    End If
                    If rs_est_bt_gprs Is Nothing = False Then
                        If rs_est_bt_gprs.State > 0 Then rs_est_bt_gprs.Close()
                        rs_est_bt_gprs = Nothing
                    End If
                Else
                    Try
                        temp_dat_id_m9(cuenta_bt_gprs_m9, nom_cuenta_bt_gprs_m9, particion_bt_gprs_m9, tipo_bt_gprs_m9, prioridad_bt_gprs_m9, codigo_bt_gprs_m9 & " - (" & canal_bt_gprs_m9 & ")", descripcion_bt_gprs_m9 & " - (" & us_zn_bt_gprs_m9 & ")", num_part_bt_gprs_m9, num_est_bt_gprs_m9, "", procedimiento_bt_gprs_m9, receptor_bt_gprs_m9, linea_bt_gprs_m9, "", Nothing)
                    Catch ex_temp_id_m9 As Exception
                        Err.Clear()
                        errors_log(ex_temp_id_m9.Message, "Servidor - Module2.9 - BastronGprs TempId")
                    End Try
                End If
                If rs_est_bt_gprs Is Nothing = False Then
                    If rs_est_bt_gprs.State > 0 Then rs_est_bt_gprs.Close()
                    rs_est_bt_gprs = Nothing
                End If
            Else
                ' This call has its own handler, so a failure here is logged under its own label
                ' and the tag recordset below is still closed.
                Try
                    temp_dat_id_m9(cuenta_bt_gprs_m9, nom_cuenta_bt_gprs_m9, particion_bt_gprs_m9, tipo_bt_gprs_m9, prioridad_bt_gprs_m9, codigo_bt_gprs_m9 & " - (" & canal_bt_gprs_m9 & ")", descripcion_bt_gprs_m9 & " - (" & us_zn_bt_gprs_m9 & ")", num_part_bt_gprs_m9, num_est_bt_gprs_m9, "", procedimiento_bt_gprs_m9, receptor_bt_gprs_m9, linea_bt_gprs_m9, "", Nothing)
                Catch ex_temp_id_m9 As Exception
                    Err.Clear()
                    errors_log(ex_temp_id_m9.Message, "Servidor - Module2.9 - BastronGprs TempId")
                End Try
            End If
            ' This runs on every path that reaches it, including the unknown-tag branch.
            If rs_buscar_tag Is Nothing = False Then
                If rs_buscar_tag.State > 0 Then rs_buscar_tag.Close()
                rs_buscar_tag = Nothing
            End If
            ' The result is True here; after a caught exception it is False, since an
            ' unassigned Boolean function returns its default.
            baston_gprs = True
        Catch ex_baston_gprs As Exception
            ' Clears the VB Err object before the exception message and event details are logged.
            Err.Clear()
            errors_log(ex_baston_gprs.Message, "Servidor - Module2.9 - GRPS Event" & cuenta_bt_gprs_m9 & " - " & nom_cuenta_bt_gprs_m9 & " num_part: " & num_part_bt_gprs_m9 & " codigo: " & codigo_bt_gprs_m9 & " particion:" & particion_bt_gprs_m9 & " descrip: " & descripcion_bt_gprs_m9)
            If rs_est_bt_gprs Is Nothing = False Then
                If rs_est_bt_gprs.State > 0 Then rs_est_bt_gprs.Close()
            End If
            If rs_buscar_tag Is Nothing = False Then
                If rs_buscar_tag.State > 0 Then rs_buscar_tag.Close()
            End If
        End Try
    End Function
End Module
