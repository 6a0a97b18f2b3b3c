Imports ADODB
Imports System.ServiceProcess
Imports System.Threading
Partial Module Module2_5

    ''' <summary>
    ''' Holds only the worker started by the latest call; each call that queues an event replaces it
    ''' with a new thread.
    ''' </summary>
    Dim thread_sms_whats As Thread
    ''' <summary>
    ''' Returns True once the event is routed, and False when an exception is caught. The event is
    ''' queued for operators, or written to history when its station is disabled.
    ''' </summary>
    Private Function baston_gprs(ByVal cuenta_bt_gprs_m5 As String, ByVal nom_cuenta_bt_gprs_m5 As String, ByVal num_part_bt_gprs_m5 As String, ByVal codigo_bt_gprs_m5 As String, ByVal us_zn_bt_gprs_m5 As String, ByVal tag_gprs_m5 As String, ByVal num_est_bt_gprs_m5 As String, ByVal tipo_bt_gprs_m5 As String, ByVal prioridad_bt_gprs_m5 As String, ByVal descripcion_bt_gprs_m5 As String, ByVal particion_bt_gprs_m5 As String, ByVal canal_bt_gprs_m5 As String, ByVal procedimiento_bt_gprs_m5 As String, ByVal receptor_bt_gprs_m5 As String, ByVal linea_bt_gprs_m5 As String, ByVal no_busca_zona_bt_gprs_m5 As String, ByVal fecha_g_bt_gprs_m5 As String, ByVal hora_g_bt_gprs_m5 As String, ByVal longitud_bt_gprs_m5 As String, ByVal latitud_bt_gprs_m5 As String) As Boolean
        Dim rs_tag_gprs_baston_gprs_m5 As New ADODB.Recordset
        Dim rs_des_est_baston_gprs_m5 As ADODB.Recordset = Nothing
        Try

            ' Looks up the device tag, with single quotes doubled.
            rs_tag_gprs_baston_gprs_m5.Open("select * from tag_gprs where  tag = '" & Replace(tag_gprs_m5, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rs_tag_gprs_baston_gprs_m5.EOF Then
                ' A tag row with an empty or null name is queued without a name, as an unknown tag
                ' is, and not recorded in history.
                If Not IsDBNull(rs_tag_gprs_baston_gprs_m5.Fields("nombre").Value) And rs_tag_gprs_baston_gprs_m5.Fields("nombre").Value.ToString <> "" Then
                    rs_des_est_baston_gprs_m5 = New ADODB.Recordset
                    ' A row in deshabilita_est for this station number means the station is
                    ' disabled.
                    rs_des_est_baston_gprs_m5.Open("select * from deshabilita_est where numero = '" & Replace(num_est_bt_gprs_m5, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    ' No disabled-station row was found, so the event goes to the operator queue.
                    If rs_des_est_baston_gprs_m5.EOF Then

                        ' The code gets the channel appended, so "E120" on channel "3" becomes
                        ' "E120 - (3)". The description gets the tag name and user/zone appended.
                        temp_dat_id_m5(New String() {cuenta_bt_gprs_m5, nom_cuenta_bt_gprs_m5, particion_bt_gprs_m5, tipo_bt_gprs_m5, prioridad_bt_gprs_m5, codigo_bt_gprs_m5 + " - (" & canal_bt_gprs_m5 & ")", descripcion_bt_gprs_m5 + " - " + rs_tag_gprs_baston_gprs_m5.Fields("nombre").Value.ToString + " - (" + us_zn_bt_gprs_m5 + ")", num_part_bt_gprs_m5, num_est_bt_gprs_m5, "", procedimiento_bt_gprs_m5, receptor_bt_gprs_m5, linea_bt_gprs_m5, "", Nothing})

                        thread_sms_whats = New Thread(AddressOf send_sms_msj_whats_group_gps)
                        ' The tag name is read here, before the thread starts. The worker gets a
                        ' plain string and never touches the recordset, which is closed below.
                        thread_sms_whats.Start(New Object() {cuenta_bt_gprs_m5, num_part_bt_gprs_m5, nom_cuenta_bt_gprs_m5, tag_gprs_m5, longitud_bt_gprs_m5, latitud_bt_gprs_m5, fecha_g_bt_gprs_m5, hora_g_bt_gprs_m5, tipo_bt_gprs_m5, prioridad_bt_gprs_m5, codigo_bt_gprs_m5, descripcion_bt_gprs_m5, particion_bt_gprs_m5, us_zn_bt_gprs_m5, rs_tag_gprs_baston_gprs_m5.Fields("nombre").Value.ToString, Nothing})



                    Else

                        ' The station is disabled, so the event skips the queue. It is written
                        ' straight to history with a note in the configured language.
                        If idioma = "English" Then
                            ' Time and date are formatted as HH:mm:ss and dd/MM/yyyy. The note
                            ' starts with hora_mon and a space.
                            hist_dat_id(New String() {cuenta_bt_gprs_m5, num_part_bt_gprs_m5, codigo_bt_gprs_m5, tipo_bt_gprs_m5, prioridad_bt_gprs_m5, descripcion_bt_gprs_m5 + " - " + rs_tag_gprs_baston_gprs_m5.Fields("nombre").Value.ToString + " - (" + us_zn_bt_gprs_m5 + ")", nom_cuenta_bt_gprs_m5, particion_bt_gprs_m5, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon + " Automatic Dispatch System - No Procedure Selected Event", receptor_bt_gprs_m5, linea_bt_gprs_m5, Nothing})
                        Else
                            hist_dat_id(New String() {cuenta_bt_gprs_m5, num_part_bt_gprs_m5, codigo_bt_gprs_m5, tipo_bt_gprs_m5, prioridad_bt_gprs_m5, descripcion_bt_gprs_m5 + " - " + rs_tag_gprs_baston_gprs_m5.Fields("nombre").Value.ToString + " - (" + us_zn_bt_gprs_m5 + ")", nom_cuenta_bt_gprs_m5, particion_bt_gprs_m5, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon + " Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_bt_gprs_m5, linea_bt_gprs_m5, Nothing})
                        End If


                    End If
                    ' State 0 means closed, so only an open recordset is closed before the
                    ' reference is dropped.
                    If Not rs_des_est_baston_gprs_m5 Is Nothing Then
                        If rs_des_est_baston_gprs_m5.State > 0 Then
                            rs_des_est_baston_gprs_m5.Close()

                        End If
                        rs_des_est_baston_gprs_m5 = Nothing
                    End If
                Else
                    Try
                        temp_dat_id_m5(New String() {cuenta_bt_gprs_m5, nom_cuenta_bt_gprs_m5, particion_bt_gprs_m5, tipo_bt_gprs_m5, prioridad_bt_gprs_m5, codigo_bt_gprs_m5 + " - (" & canal_bt_gprs_m5 & ")", descripcion_bt_gprs_m5 + " - (" + us_zn_bt_gprs_m5 + ")", num_part_bt_gprs_m5, num_est_bt_gprs_m5, "", procedimiento_bt_gprs_m5, receptor_bt_gprs_m5, linea_bt_gprs_m5, "", Nothing})
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servidor - Module2.5 - BastronGprs TempId")
                    End Try
                End If
                ' In the empty-name case the disabled-station recordset was never created, so this
                ' check finds Nothing.
                If Not rs_des_est_baston_gprs_m5 Is Nothing Then
                    If rs_des_est_baston_gprs_m5.State > 0 Then
                        rs_des_est_baston_gprs_m5.Close()

                    End If
                    rs_des_est_baston_gprs_m5 = Nothing
                End If

            Else
                ' An unknown tag still queues the event, without a tag name. Its own Try lets a
                ' failure be logged under a separate label while the tag recordset is still closed
                ' afterwards.
                Try
                    temp_dat_id_m5(New String() {cuenta_bt_gprs_m5, nom_cuenta_bt_gprs_m5, particion_bt_gprs_m5, tipo_bt_gprs_m5, prioridad_bt_gprs_m5, codigo_bt_gprs_m5 + " - (" & canal_bt_gprs_m5 & ")", descripcion_bt_gprs_m5 + " - (" + us_zn_bt_gprs_m5 + ")", num_part_bt_gprs_m5, num_est_bt_gprs_m5, "", procedimiento_bt_gprs_m5, receptor_bt_gprs_m5, linea_bt_gprs_m5, "", Nothing})

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.5 - BastronGprs TempId")

                End Try
            End If
            ' Runs on every path that reaches it without an exception.
            If Not rs_tag_gprs_baston_gprs_m5 Is Nothing Then
                If rs_tag_gprs_baston_gprs_m5.State > 0 Then
                    rs_tag_gprs_baston_gprs_m5.Close()

                End If
                rs_tag_gprs_baston_gprs_m5 = Nothing
            End If

            Return True
        Catch ex As Exception
            ' Any error in the lookups or the routing ends up here. It is logged with the account,
            ' partition, code and description, and the function then returns False.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.5 - GRPS Event" + cuenta_bt_gprs_m5 + " - " + nom_cuenta_bt_gprs_m5 + " num_part: " + num_part_bt_gprs_m5 + " codigo: " + codigo_bt_gprs_m5 + " particion:" + particion_bt_gprs_m5 + " descrip: " + descripcion_bt_gprs_m5)
            If Not rs_des_est_baston_gprs_m5 Is Nothing Then
                If rs_des_est_baston_gprs_m5.State > 0 Then rs_des_est_baston_gprs_m5.Close()
            End If
            If Not rs_tag_gprs_baston_gprs_m5 Is Nothing Then
                If rs_tag_gprs_baston_gprs_m5.State > 0 Then rs_tag_gprs_baston_gprs_m5.Close()
            End If

        End Try
    End Function


End Module
