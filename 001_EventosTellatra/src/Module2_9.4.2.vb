' Handles one GPS panic-device event by looking its tag up in tag_gprs over the module's dbs
' connection. For a tag with a name, the code then checks the station number against
' deshabilita_est. If the station is not listed, the event is queued through temp_dat_id_m9 and an
' alert is sent on a new thread. If it is listed, the event is written straight to history through
' hist_dat_id. Unknown or unnamed tags are only queued, without a name or alert, and any failure
' is written to errors_log.
Imports System.Data.SqlClient
Imports System.Threading
Imports System.ServiceProcess
Imports System.IO.Ports

Partial Module Module2_9

    ''' <summary>
    ''' Handles one GPS panic-device event by its tag. It returns True once the event is handled,
    ''' and False after a logged error.
    ''' </summary>
    Private Function baston_gprs(ByVal cuenta_bt_gprs_m9 As String, ByVal nom_cuenta_bt_gprs_m9 As String, ByVal num_part_bt_gprs_m9 As String, ByVal codigo_bt_gprs_m9 As String, ByVal us_zn_bt_gprs_m9 As String, ByVal tag_gprs_m9 As String, ByVal num_est_bt_gprs_m9 As String, ByVal tipo_bt_gprs_m9 As String, ByVal prioridad_bt_gprs_m9 As String, ByVal descripcion_bt_gprs_m9 As String, ByVal particion_bt_gprs_m9 As String, ByVal canal_bt_gprs_m9 As String, ByVal procedimiento_bt_gprs_m9 As String, ByVal receptor_bt_gprs_m9 As String, ByVal linea_bt_gprs_m9 As String, ByVal no_busca_zona_bt_gprs_m9 As String, ByVal fecha_g_bt_gprs_m9 As String, ByVal hora_g_bt_gprs_m9 As String, ByVal longitud_bt_gprs_m9 As String, ByVal latitud_bt_gprs_m9 As String) As Boolean
        ' Declared without New, so it stays Nothing on the unknown-tag and unnamed-tag paths, and
        ' every cleanup block tests for Nothing before closing it.
        Dim rss_dis As ADODB.Recordset
        Dim rs_dispositivos As New ADODB.Recordset
        Try
            ' Doubling apostrophes keeps a tag containing one inside the SQL literal.
            rs_dispositivos.Open("select * from tag_gprs where  tag_gprs = '" & Replace(tag_gprs_m9, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rs_dispositivos.EOF Then
                ' A tag row whose name is null or empty is queued without a name, as an unknown
                ' tag is, and sends no alert. DBNull.ToString gives "", so the second test does
                ' not throw.
                If Not IsDBNull(rs_dispositivos.Fields("nombre").Value) And rs_dispositivos.Fields("nombre").Value.ToString <> "" Then
                    rss_dis = New ADODB.Recordset
                    ' Any row for this station number means it is disabled, so the event skips the
                    ' queue and the alert and goes to history instead.
                    rss_dis.Open("select * from deshabilita_est where numero = '" & Replace(num_est_bt_gprs_m9, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rss_dis.EOF Then
                        ' The queued code is the event code with the channel appended, so code
                        ' "E120" on channel "1" becomes "E120 - (1)". The description gets the tag
                        ' name and user/zone appended, as "description - name - (zone)".
                        temp_dat_id_m9(cuenta_bt_gprs_m9, nom_cuenta_bt_gprs_m9, particion_bt_gprs_m9, tipo_bt_gprs_m9, prioridad_bt_gprs_m9, codigo_bt_gprs_m9 & " - " & "(" & canal_bt_gprs_m9 & ")", descripcion_bt_gprs_m9 & " - " & rs_dispositivos.Fields("nombre").Value.ToString & " - " & "(" & us_zn_bt_gprs_m9 & ")", num_part_bt_gprs_m9, num_est_bt_gprs_m9, "", procedimiento_bt_gprs_m9, receptor_bt_gprs_m9, linea_bt_gprs_m9, "", Nothing)

                        ' VB array bounds are inclusive, so this holds 16 slots, 0 to 15.
                        ' Thread.Start passes it as a single Object, so the slot order is the only
                        ' link to the receiving method.
                        Dim var_Param(15) As Object
                        var_Param(0) = cuenta_bt_gprs_m9
                        var_Param(1) = num_part_bt_gprs_m9
                        var_Param(2) = nom_cuenta_bt_gprs_m9
                        var_Param(3) = tag_gprs_m9
                        var_Param(4) = longitud_bt_gprs_m9
                        var_Param(5) = latitud_bt_gprs_m9
                        var_Param(6) = fecha_g_bt_gprs_m9
                        var_Param(7) = hora_g_bt_gprs_m9
                        var_Param(8) = tipo_bt_gprs_m9
                        var_Param(9) = prioridad_bt_gprs_m9
                        var_Param(10) = codigo_bt_gprs_m9
                        var_Param(11) = descripcion_bt_gprs_m9
                        var_Param(12) = particion_bt_gprs_m9
                        var_Param(13) = us_zn_bt_gprs_m9
                        var_Param(14) = rs_dispositivos.Fields("nombre").Value.ToString
                        ' thread_sms_whats is a module field that is replaced on each event. The
                        ' alert runs on its own thread, so this function returns without waiting
                        ' for the send.
                        thread_sms_whats = New Thread(AddressOf send_sms_msj_whats_group_gps)
                        thread_sms_whats.Start(var_Param)
                    Else
                        ' Only an idioma of exactly "English" selects the English note, and any
                        ' other value gives the Spanish one. Apart from that note, both calls
                        ' write the same row: the local time as HH:mm:ss, the date as dd/MM/yyyy,
                        ' and hora_mon at the start of the note.
                        If idioma = "English" Then
                            'se inserta el evento en la tabla historial
                            hist_dat_id(cuenta_bt_gprs_m9, num_part_bt_gprs_m9, codigo_bt_gprs_m9, tipo_bt_gprs_m9, prioridad_bt_gprs_m9, descripcion_bt_gprs_m9 & " - " & rs_dispositivos.Fields("nombre").Value.ToString & " - " & "(" & us_zn_bt_gprs_m9 & ")", nom_cuenta_bt_gprs_m9, particion_bt_gprs_m9, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Automatic Dispatch System - No Procedure Selected Event", receptor_bt_gprs_m9, linea_bt_gprs_m9, Nothing)
                        Else
                            hist_dat_id(cuenta_bt_gprs_m9, num_part_bt_gprs_m9, codigo_bt_gprs_m9, tipo_bt_gprs_m9, prioridad_bt_gprs_m9, descripcion_bt_gprs_m9 & " - " & rs_dispositivos.Fields("nombre").Value.ToString & " - " & "(" & us_zn_bt_gprs_m9 & ")", nom_cuenta_bt_gprs_m9, particion_bt_gprs_m9, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_bt_gprs_m9, linea_bt_gprs_m9, Nothing)
                        End If
                    End If
                    ' Closing here leaves rss_dis as Nothing, so the later check at the end of the
                    ' found-tag branch does nothing on this path.
                    If Not rss_dis Is Nothing Then
                        If rss_dis.State > 0 Then
                            rss_dis.Close()
                        End If
                        rss_dis = Nothing
                    End If
                Else
                    ' This inner Try logs a failed queue insert under its own label, so the
                    ' function still reaches the True result.
                    Try
                        temp_dat_id_m9(cuenta_bt_gprs_m9, nom_cuenta_bt_gprs_m9, particion_bt_gprs_m9, tipo_bt_gprs_m9, prioridad_bt_gprs_m9, codigo_bt_gprs_m9 & " - " & "(" & canal_bt_gprs_m9 & ")", descripcion_bt_gprs_m9 & " - " & "(" & us_zn_bt_gprs_m9 & ")", num_part_bt_gprs_m9, num_est_bt_gprs_m9, "", procedimiento_bt_gprs_m9, receptor_bt_gprs_m9, linea_bt_gprs_m9, "", Nothing)
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servidor - Module2.9 - BastronGprs TempId")
                    End Try
                End If
                ' On the unnamed-tag path rss_dis was never created, which is why the Nothing test
                ' is needed here.
                If Not rss_dis Is Nothing Then
                    If rss_dis.State > 0 Then
                        rss_dis.Close()
                    End If
                    rss_dis = Nothing
                End If
            Else
                ' An unknown tag is queued the same way as an unnamed one, with no name in the
                ' description and no alert thread.
                Try
                    temp_dat_id_m9(cuenta_bt_gprs_m9, nom_cuenta_bt_gprs_m9, particion_bt_gprs_m9, tipo_bt_gprs_m9, prioridad_bt_gprs_m9, codigo_bt_gprs_m9 & " - " & "(" & canal_bt_gprs_m9 & ")", descripcion_bt_gprs_m9 & " - " & "(" & us_zn_bt_gprs_m9 & ")", num_part_bt_gprs_m9, num_est_bt_gprs_m9, "", procedimiento_bt_gprs_m9, receptor_bt_gprs_m9, linea_bt_gprs_m9, "", Nothing)
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.9 - BastronGprs TempId")
                End Try
            End If
            If Not rs_dispositivos Is Nothing Then
                If rs_dispositivos.State > 0 Then
                    rs_dispositivos.Close()
                End If
                rs_dispositivos = Nothing
            End If
            ' This is also reached after an inner queue insert has failed and been logged, because
            ' those exceptions are caught inside the branches.
            baston_gprs = True

        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.9 - GRPS Event" &
                       cuenta_bt_gprs_m9 & " - " & nom_cuenta_bt_gprs_m9 &
                       " num_part: " & num_part_bt_gprs_m9 &
                       " codigo: " & codigo_bt_gprs_m9 &
                       " particion:" & particion_bt_gprs_m9 &
                       " descrip: " & descripcion_bt_gprs_m9)
            ' An exception can happen before rss_dis is created or after it is closed, so both
            ' recordsets are closed only if they exist and are still open.
            If Not rss_dis Is Nothing Then
                If rss_dis.State > 0 Then rss_dis.Close()
            End If
            If Not rs_dispositivos Is Nothing Then
                If rs_dispositivos.State > 0 Then rs_dispositivos.Close()
            End If
        End Try
    End Function

End Module
