Imports System.Threading
Imports System.Runtime.InteropServices.Marshal

Partial Module Module2_1

    ''' <summary>
    ''' Holds only the most recently started notification thread; each alarm that reaches the send
    ''' step replaces it, and earlier threads keep running on their own.
    ''' </summary>
    Dim thread_sms_whats As Thread

    ''' <summary>
    ''' Looks up the tracker tag, then either queues the event and starts a background SMS/WhatsApp
    ''' send, or writes an automatic-dispatch history entry when the station is listed as disabled.
    ''' Returns True once the event is handled; after a caught error the function ends without a
    ''' Return and yields the Boolean default False.
    ''' </summary>
    Private Function baston_gprs(ByVal cuenta_bt_gprs_m1 As String, _
                             ByVal nom_cuenta_bt_gprs_m1 As String, ByVal num_part_bt_gprs_m1 As String, ByVal codigo_bt_gprs_m1 As String, _
                             ByVal us_zn_bt_gprs_m1 As String, _
                             ByVal tag_gprs_m1 As String, _
                             ByVal num_est_bt_gprs_m1 As String, ByVal tipo_bt_gprs_m1 As String, _
                             ByVal prioridad_bt_gprs_m1 As String, ByVal descripcion_bt_gprs_m1 As String, ByVal particion_bt_gprs_m1 As String, _
                             ByVal canal_bt_gprs_m1 As String, ByVal procedimiento_bt_gprs_m1 As String, ByVal receptor_bt_gprs_m1 As String, ByVal linea_bt_gprs_m1 As String, ByVal no_busca_zona_bt_gprs_m1 As String, _
                             ByVal fecha_g_bt_gprs_m1 As String, ByVal hora_g_bt_gprs_m1 As String, ByVal longitud_bt_gprs_m1 As String, ByVal latitud_bt_gprs_m1 As String) As Boolean
        ' Declared before the Try so that the recordsets can also be released when the Try ends,
        ' whether or not it failed.
        Dim deshabilita_rs As ADODB.Recordset = Nothing
        Dim tag_gprs_rs As ADODB.Recordset = Nothing
        Try
            '************************************************************************************************
            tag_gprs_rs = New ADODB.Recordset
            'Busca id asignado a tag_gprs
            tag_gprs_rs.Open("select * from tag_gprs where  tag = '" & Replace(tag_gprs_m1, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' A tag with no row in tag_gprs goes to the Else branch, which still queues the event
            ' but without a tag name.
            If Not tag_gprs_rs.EOF Then
                ' With And both sides are evaluated, and a DBNull name turns to an empty string
                ' through ToString. A tag row with a null or empty name is therefore queued
                ' without a tag name, as an unknown tag is, and nothing is sent.
                If Not IsDBNull(tag_gprs_rs!nombre.Value) And tag_gprs_rs!nombre.Value.ToString <> "" Then
                    '############ si encuentra un id procede a verificar el tipo de notificacion, sms, whats ta
                    '__________________ si la zona esta en cancelacion automatica muy util si se va a efecutar mantenimientos
                    deshabilita_rs = New ADODB.Recordset 'deshabilita_est.Recordset
                    ' Any row for this station number counts as disabled; the row's columns are
                    ' never read.
                    deshabilita_rs.Open("select * from deshabilita_est where numero = '" & Replace(num_est_bt_gprs_m1, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    ' EOF means the station is not disabled, so the event follows the normal alarm
                    ' path.
                    If deshabilita_rs.EOF Then
                        '#######################################################################################################
                        Try
                            ' The tag name and zone are appended to the description. For example,
                            ' "Panic", tag "Unit 4" and zone "12" give "Panic - Unit 4 - (12)",
                            ' and the channel is appended to the code the same way.
                            temp_dat_id_m1(New String() {cuenta_bt_gprs_m1, nom_cuenta_bt_gprs_m1, particion_bt_gprs_m1, tipo_bt_gprs_m1, prioridad_bt_gprs_m1, codigo_bt_gprs_m1 + " - (" & canal_bt_gprs_m1 & ")", descripcion_bt_gprs_m1 & " - " & tag_gprs_rs!nombre.Value.ToString & " - (" & us_zn_bt_gprs_m1 & ")", num_part_bt_gprs_m1, num_est_bt_gprs_m1, "", procedimiento_bt_gprs_m1, receptor_bt_gprs_m1, linea_bt_gprs_m1, "", Nothing})
                        Catch Exception As Exception
                            ' A failure to queue is logged, as on the untagged path below, and
                            ' the notification is still sent.
                            Err.Clear()
                            errors_log(Exception.Message, "Servidor - Module2.1 - BastronGprs TempId")

                        End Try
                        '_____________________ Manda SMS o Whatsapp________________________
                        Dim datos_m_1(15) As Object
                        ' The slot order is the positional layout send_sms_msj_whats_group_gps
                        ' reads; index 15 of the 16 slots is left Nothing.
                        datos_m_1(0) = cuenta_bt_gprs_m1
                        datos_m_1(1) = num_part_bt_gprs_m1
                        datos_m_1(2) = nom_cuenta_bt_gprs_m1
                        datos_m_1(3) = tag_gprs_m1
                        datos_m_1(4) = longitud_bt_gprs_m1
                        datos_m_1(5) = latitud_bt_gprs_m1
                        datos_m_1(6) = fecha_g_bt_gprs_m1
                        datos_m_1(7) = hora_g_bt_gprs_m1
                        datos_m_1(8) = tipo_bt_gprs_m1
                        datos_m_1(9) = prioridad_bt_gprs_m1
                        datos_m_1(10) = codigo_bt_gprs_m1
                        datos_m_1(11) = descripcion_bt_gprs_m1
                        datos_m_1(12) = particion_bt_gprs_m1
                        datos_m_1(13) = us_zn_bt_gprs_m1
                        ' The name is copied out as a string here because the recordset is closed
                        ' before the thread runs.
                        datos_m_1(14) = tag_gprs_rs!nombre.Value.ToString
                        ' Sending runs on its own thread so slow SMS or WhatsApp delivery does not
                        ' hold up event processing.
                        thread_sms_whats = New Thread(New ParameterizedThreadStart(AddressOf send_sms_msj_whats_group_gps))
                        thread_sms_whats.Start(datos_m_1)
                    Else
                        ''_______________________Detiene notificacion ya que se encuentra en Mantenimiento o en cancelacion automatica__________________________
                        If idioma = "English" Then
                            ' The event is recorded straight to history instead of the operator
                            ' queue. Converting to universal time and back gives the machine's
                            ' local time for the time and date columns.
                            hist_dat_id(New String() {cuenta_bt_gprs_m1, num_part_bt_gprs_m1, codigo_bt_gprs_m1, tipo_bt_gprs_m1, prioridad_bt_gprs_m1, descripcion_bt_gprs_m1 & " - " & tag_gprs_rs!nombre.Value.ToString & " - (" & us_zn_bt_gprs_m1 & ")", nom_cuenta_bt_gprs_m1, particion_bt_gprs_m1, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Automatic Dispatch System - No Procedure Selected Event", receptor_bt_gprs_m1, linea_bt_gprs_m1, Nothing})
                        Else
                            hist_dat_id(New String() {cuenta_bt_gprs_m1, num_part_bt_gprs_m1, codigo_bt_gprs_m1, tipo_bt_gprs_m1, prioridad_bt_gprs_m1, descripcion_bt_gprs_m1 & " - " & tag_gprs_rs!nombre.Value.ToString & " - (" & us_zn_bt_gprs_m1 & ")", nom_cuenta_bt_gprs_m1, particion_bt_gprs_m1, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_bt_gprs_m1, linea_bt_gprs_m1, Nothing})
                        End If
                    End If
                    ' Closing here and setting the variable to Nothing leaves the next check with
                    ' nothing to release on this path.
                    If deshabilita_rs IsNot Nothing Then
                        If deshabilita_rs.State > 0 Then
                            deshabilita_rs.Close()
                        End If
                        deshabilita_rs = Nothing
                    End If
                Else
                    Try
                        temp_dat_id_m1(New String() {cuenta_bt_gprs_m1, nom_cuenta_bt_gprs_m1, particion_bt_gprs_m1, tipo_bt_gprs_m1, prioridad_bt_gprs_m1, codigo_bt_gprs_m1 + " - (" & canal_bt_gprs_m1 & ")", descripcion_bt_gprs_m1 & " - (" & us_zn_bt_gprs_m1 & ")", num_part_bt_gprs_m1, num_est_bt_gprs_m1, "", procedimiento_bt_gprs_m1, receptor_bt_gprs_m1, linea_bt_gprs_m1, "", Nothing})
                    Catch Exception As Exception
                        Err.Clear()
                        errors_log(Exception.Message, "Servidor - Module2.1 - BastronGprs TempId")
                    End Try
                End If
                If deshabilita_rs IsNot Nothing Then
                    If deshabilita_rs.State > 0 Then
                        deshabilita_rs.Close()
                    End If
                    deshabilita_rs = Nothing
                End If
            Else
                Try
                    ' An unregistered tag is still queued for operators, and a failure here is
                    ' logged.
                    temp_dat_id_m1(New String() {cuenta_bt_gprs_m1, nom_cuenta_bt_gprs_m1, particion_bt_gprs_m1, tipo_bt_gprs_m1, prioridad_bt_gprs_m1, codigo_bt_gprs_m1 + " - (" & canal_bt_gprs_m1 & ")", descripcion_bt_gprs_m1 & " - (" & us_zn_bt_gprs_m1 & ")", num_part_bt_gprs_m1, num_est_bt_gprs_m1, "", procedimiento_bt_gprs_m1, receptor_bt_gprs_m1, linea_bt_gprs_m1, "", Nothing})
                Catch Exception As Exception
                    Err.Clear()
                    errors_log(Exception.Message, "Servidor - Module2.1 - BastronGprs TempId")
                End Try
            End If
            ' This release runs only when no exception occurred earlier in the Try.
            If tag_gprs_rs IsNot Nothing Then
                If tag_gprs_rs.State > 0 Then
                    tag_gprs_rs.Close()
                End If
                tag_gprs_rs = Nothing
            End If
            '_____________________ Salida_____________
            Return True
        Catch ex As Exception
            Err.Clear()
            ' The log message carries the account, partition, code and description, so a failed
            ' event can be traced.
            errors_log(ex.Message, "Servidor - Module2.1 - GRPS Event" & cuenta_bt_gprs_m1 & " - " & nom_cuenta_bt_gprs_m1 & " num_part: " & num_part_bt_gprs_m1 & " codigo: " & codigo_bt_gprs_m1 & " particion:" & particion_bt_gprs_m1 & " descrip: " & descripcion_bt_gprs_m1)
        Finally
            If tag_gprs_rs IsNot Nothing Then
                If tag_gprs_rs.State > 0 Then
                    tag_gprs_rs.Close()
                End If
                tag_gprs_rs = Nothing
            End If
            If deshabilita_rs IsNot Nothing Then
                If deshabilita_rs.State > 0 Then
                    deshabilita_rs.Close()
                End If
                deshabilita_rs = Nothing
            End If
        End Try
    End Function

End Module
