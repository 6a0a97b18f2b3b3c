' Processes one decoded alarm event. It unpacks a 33-slot object array and matches the event's
' zone against the zonas table. The event is then stored either as a pending alarm through
' temp_dat_id_m0 or directly in history through hist_dat_id_m0, depending on whether the zone is
' inactive and whether the event code has a deshabilita_est row. Active-zone and unmatched events
' also start a background thread that runs verifica_group_sms_mail_notify on a string array. When
' no zone matches and pref is set, the event goes to baston_gprs instead. Afterwards the method
' upserts gps_reg, refreshes the autotest row and closes its recordsets, sending all SQL through
' cmd_alarm_cid on the shared dbs connection.
Imports System.Threading

Partial Module Module2
    ''' <summary>
    ''' Expects at least 33 slots, read by fixed position from 0 to 32; a shorter array throws
    ''' before the Try blocks and escapes to the caller. Every slot is kept as Object, so later
    ''' comparisons such as pref &lt;&gt; "" and mask3 = False are late-bound.
    ''' </summary>
    Friend Sub alarm_CID(ByVal array_alarm_m0() As Object)
        Dim cuenta As Object = (array_alarm_m0(0))
        Dim num_part As Object = (array_alarm_m0(1))
        Dim cod_evento As Object = (array_alarm_m0(2))
        Dim linea As Object = (array_alarm_m0(3))
        Dim particion As Object = (array_alarm_m0(4))
        Dim receptor As Object = (array_alarm_m0(5))
        Dim cta_trad As Object = (array_alarm_m0(6))
        Dim mensaje As Object = (array_alarm_m0(7))
        Dim aa As Object = (array_alarm_m0(8))
        Dim codigoid As Object = (array_alarm_m0(9))
        Dim pref As Object = (array_alarm_m0(10))
        Dim fecha_mon As Object = (array_alarm_m0(11))
        Dim hora_mon As Object = (array_alarm_m0(12))
        Dim GPS3 As Object = (array_alarm_m0(13))
        Dim SOUND3 As Object = (array_alarm_m0(14))
        Dim mask3 As Object = (array_alarm_m0(15))
        Dim state3 As Object = (array_alarm_m0(16))
        Dim ready3 As Object = (array_alarm_m0(17))
        Dim clean3 As Object = (array_alarm_m0(18))
        Dim just3 As Object = (array_alarm_m0(19))
        Dim backup3 As Object = (array_alarm_m0(20))
        Dim armed3 As Object = (array_alarm_m0(21))
        Dim forget3 As Object = (array_alarm_m0(22))
        Dim address3 As Object = (array_alarm_m0(23))
        Dim accessory_info3 As Object = (array_alarm_m0(24))
        Dim cam_e_ip As Object = (array_alarm_m0(25))
        Dim usuario_e_ip As Object = (array_alarm_m0(26))
        Dim pass_e_ip As Object = (array_alarm_m0(27))
        Dim diag As Object = (array_alarm_m0(28))
        Dim lat As Object = (array_alarm_m0(29))
        Dim lon As Object = (array_alarm_m0(30))
        Dim bat As Object = (array_alarm_m0(31))
        Dim sign As Object = (array_alarm_m0(32))

        ' Both recordsets are created before the outer Try so its Catch can close whichever of
        ' them is still open.
        Dim historial As ADODB.Recordset = New ADODB.Recordset
        Dim array_camaras(3) As String
        ' The camera slots start as empty strings, so notifications for unmatched zones carry
        ' blanks rather than Nothing.
        array_camaras(0) = "" : array_camaras(1) = "" : array_camaras(2) = ""
        Dim autotest As ADODB.Recordset = New ADODB.Recordset
        Dim resp_ope As String = ""
        Try
            Dim zona_procesada As Boolean = False
            Dim zona_inactiva As Boolean = False
            Dim ins_eventos As String = ""
            ' A failure here is swallowed and leaves ins_eventos as "", so the descriptions below
            ' simply lose their suffix.
            Try
                ins_eventos = mensaje_bosch(cuenta, num_part, forget3, address3, accessory_info3, cam_e_ip, usuario_e_ip, pass_e_ip, diag, lat, lon, bat, sign)
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                ' On failure resp_ope stays "" and is still passed to temp_dat_id_m0.
                resp_ope = verifica_camera_ip(cuenta, linea)
            Catch ex As Exception
                Err.Clear()
            End Try

            historial = New ADODB.Recordset
            ' Loads every zone of this account and partition; the loop below scans it in cursor
            ' order.
            historial.Open(cmd_alarm_cid("select * from zonas where cuenta_mst = ? and num_part = ?", New Object() {cuenta, num_part}), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' The zone search runs only when state3 is shorter than 3 characters. Len(Nothing) is
            ' 0, so a missing state3 also qualifies. Otherwise zona_procesada stays False and the
            ' event takes the unmatched path below.
            If Len(state3) < 3 Then
                Dim verif_ev As Boolean
                verif_ev = verifica_evento(cod_evento, particion)
                If verif_ev = True Then
                    ' mask3 compares as Boolean here, so for example a "False" string value also
                    ' lets the search run.
                    If mask3 = False Then
                        Do While Not historial.EOF
                            Dim zona As Boolean = False
                            ' us_zn1_id decides whether this zone row matches the event line. Only
                            ' the first match is handled, because of the Exit Do further down.
                            zona = us_zn1_id(historial("zona").Value.ToString, linea)
                            If zona = True Then
                                zona_procesada = True
                                ' An inactive zone is written straight to history with the
                                ' "Deactivate/Desactivada" prefix. It sends no notification, and
                                ' zona_inactiva later also skips the GPS update.
                                If historial("inactiva").Value.ToString = "True" Then
                                    zona_inactiva = True
                                    ' The idioma setting picks only the language of the
                                    ' description prefix and of the automatic-dispatch note. The
                                    ' time and date are the current local clock
                                    ' (ToUniversalTime.ToLocalTime returns the same instant), not
                                    ' the event's own time.
                                    If idioma = "English" Then
                                        hist_dat_id_m0(cuenta, num_part, cod_evento, particion, receptor, "Deactivate - " & historial("descripcion").Value.ToString & ins_eventos & " - (" & linea & ")", mensaje, aa, Now.ToUniversalTime.ToLocalTime.ToString("HH:mm:ss"), Now.ToUniversalTime.ToLocalTime.ToString("dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", GPS3, SOUND3, Nothing)
                                    Else
                                        hist_dat_id_m0(cuenta, num_part, cod_evento, particion, receptor, "Desactivada - " & historial("descripcion").Value.ToString & ins_eventos & " - (" & linea & ")", mensaje, aa, Now.ToUniversalTime.ToLocalTime.ToString("HH:mm:ss"), Now.ToUniversalTime.ToLocalTime.ToString("dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", GPS3, SOUND3, Nothing)
                                    End If
                                Else
                                    Dim deshabilita_zona As ADODB.Recordset = New ADODB.Recordset
                                    ' A row in deshabilita_est for this codigoid means the event
                                    ' needs no operator. It is then logged as already dispatched
                                    ' instead of being queued as a pending alarm.
                                    deshabilita_zona.Open(cmd_alarm_cid("select * from deshabilita_est where numero = ?", New Object() {codigoid}), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                    If deshabilita_zona.EOF = True Then
                                        ' Queued as pending with status "A". The event code gets "
                                        ' - (fecha_mon)" appended. When fecha_mon is "ANDROID",
                                        ' the description is cta_trad plus the zone text without
                                        ' ins_eventos; otherwise it is the zone text, ins_eventos
                                        ' and the line.
                                        temp_dat_id_m0(cuenta, mensaje, aa, particion, receptor, cod_evento & " - (" & fecha_mon & ")", If(fecha_mon = "ANDROID", cta_trad & " - " & historial("descripcion").Value.ToString & " - (" & linea & ")", historial("descripcion").Value.ToString & ins_eventos & " - (" & linea & ")"), num_part, codigoid, "A", hora_mon, GPS3, SOUND3, resp_ope, Nothing)
                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id_m0(cuenta, num_part, cod_evento, particion, receptor, historial("descripcion").Value.ToString & ins_eventos & " - (" & linea & ")", mensaje, aa, Now.ToUniversalTime.ToLocalTime.ToString("HH:mm:ss"), Now.ToUniversalTime.ToLocalTime.ToString("dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", GPS3, SOUND3, Nothing)
                                        Else
                                            hist_dat_id_m0(cuenta, num_part, cod_evento, particion, receptor, historial("descripcion").Value.ToString & ins_eventos & " - (" & linea & ")", mensaje, aa, Now.ToUniversalTime.ToLocalTime.ToString("HH:mm:ss"), Now.ToUniversalTime.ToLocalTime.ToString("dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", GPS3, SOUND3, Nothing)
                                        End If
                                    End If
                                    deshabilita_zona.Close()
                                    ' Camera URL, user and password are copied from the zone row
                                    ' only when they are non-null and non-empty; otherwise they
                                    ' keep "".
                                    If Not IsDBNull(historial("url_cam").Value) Then
                                        If historial("url_cam").Value.ToString <> "" Then
                                            array_camaras(0) = historial("url_cam").Value.ToString
                                        End If
                                    End If
                                    If Not IsDBNull(historial("url_user").Value) Then
                                        If historial("url_user").Value.ToString <> "" Then
                                            array_camaras(1) = historial("url_user").Value.ToString
                                        End If
                                    End If
                                    If Not IsDBNull(historial("url_pass").Value) Then
                                        If historial("url_pass").Value.ToString <> "" Then
                                            array_camaras(2) = historial("url_pass").Value.ToString
                                        End If
                                    End If
                                    ' Slots 0 to 13 are filled by position, and
                                    ' verifica_group_sms_mail_notify reads them in that order.
                                    ' Slot 9 is just3 and slot 10 is backup3.
                                    Dim array_alarm_m0_sms_whats(14) As String
                                    array_alarm_m0_sms_whats(0) = cuenta : array_alarm_m0_sms_whats(1) = mensaje : array_alarm_m0_sms_whats(2) = aa : array_alarm_m0_sms_whats(3) = particion : array_alarm_m0_sms_whats(4) = receptor : array_alarm_m0_sms_whats(5) = cod_evento : array_alarm_m0_sms_whats(6) = historial("descripcion").Value.ToString & ins_eventos & " - (" & linea & ")" : array_alarm_m0_sms_whats(7) = num_part : array_alarm_m0_sms_whats(8) = linea : array_alarm_m0_sms_whats(9) = just3 : array_alarm_m0_sms_whats(10) = backup3
                                    array_alarm_m0_sms_whats(11) = array_camaras(0) : array_alarm_m0_sms_whats(12) = array_camaras(1) : array_alarm_m0_sms_whats(13) = array_camaras(2)
                                    ' thread_sms_whats is shared by the module, and each call
                                    ' replaces it with a new thread. The notification runs
                                    ' concurrently, so this method does not wait for it.
                                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(array_alarm_m0_sms_whats)
                                End If
                                Exit Do
                            End If
                            historial.MoveNext()

                        Loop
                    End If
                End If
            End If
            ' Reached when no zone matched, or when the zone search was skipped by the state3,
            ' verifica_evento or mask3 checks.
            If zona_procesada = False Then
                ' VB treats Nothing as equal to "", so a missing pref takes the Else branch.
                If pref <> "" Then
                    baston_gprs(cuenta, mensaje, num_part, cod_evento, linea, pref, codigoid, particion, receptor, cta_trad, aa, fecha_mon, hora_mon, GPS3, SOUND3, mask3, ready3, clean3, just3, backup3)
                    ' With no device id of its own, the GPS step below keys gps_reg by pref
                    ' instead of by account.
                    If armed3 = "" Then armed3 = pref
                Else

                    ' Same disabled-code check as in the zone loop, but the description here is
                    ' cta_trad rather than a zone description.
                    Dim deshabilita_zona As ADODB.Recordset = New ADODB.Recordset
                    deshabilita_zona.Open(cmd_alarm_cid("select * from deshabilita_est where numero = ?", New Object() {codigoid}), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If deshabilita_zona.EOF = True Then
                        temp_dat_id_m0(cuenta, mensaje, aa, particion, receptor, cod_evento & " - (" & fecha_mon & ")", cta_trad & ins_eventos & " - (" & linea & ")", num_part, codigoid, "A", hora_mon, GPS3, SOUND3, resp_ope, Nothing)
                    Else
                        If idioma = "English" Then
                            hist_dat_id_m0(cuenta, num_part, cod_evento, particion, receptor, cta_trad & ins_eventos & " - (" & linea & ")", mensaje, aa, Now.ToUniversalTime.ToLocalTime.ToString("HH:mm:ss"), Now.ToUniversalTime.ToLocalTime.ToString("dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", GPS3, SOUND3, Nothing)
                        Else
                            hist_dat_id_m0(cuenta, num_part, cod_evento, particion, receptor, cta_trad & ins_eventos & " - (" & linea & ")", mensaje, aa, Now.ToUniversalTime.ToLocalTime.ToString("HH:mm:ss"), Now.ToUniversalTime.ToLocalTime.ToString("dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", GPS3, SOUND3, Nothing)
                        End If
                    End If
                    deshabilita_zona.Close()

                    ' array_camaras is still all "" on this path, because only a matched zone
                    ' fills it.
                    Dim array_alarm_m0_sms_whats(14) As String
                    array_alarm_m0_sms_whats(0) = cuenta : array_alarm_m0_sms_whats(1) = mensaje : array_alarm_m0_sms_whats(2) = aa : array_alarm_m0_sms_whats(3) = particion : array_alarm_m0_sms_whats(4) = receptor : array_alarm_m0_sms_whats(5) = cod_evento : array_alarm_m0_sms_whats(6) = cta_trad & ins_eventos & " - (" & linea & ")" : array_alarm_m0_sms_whats(7) = num_part : array_alarm_m0_sms_whats(8) = linea : array_alarm_m0_sms_whats(9) = just3 : array_alarm_m0_sms_whats(10) = backup3
                    array_alarm_m0_sms_whats(11) = array_camaras(0) : array_alarm_m0_sms_whats(12) = array_camaras(1) : array_alarm_m0_sms_whats(13) = array_camaras(2)
                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                    thread_sms_whats.Start(array_alarm_m0_sms_whats)
                End If
            End If
            ' Runs for active, unmatched and skipped zones. Only an inactive matched zone prevents
            ' the GPS update.
            If zona_inactiva = False Then
                Dim alm_gps As ADODB.Recordset = Nothing
                Try

                    ' The GPS step runs only when just3 is non-empty; it is bound to the longitud
                    ' column below.
                    If just3 <> "" Then
                        alm_gps = New ADODB.Recordset
                        ' A device id in armed3 keys the lookup by id_disp; without one, the
                        ' lookup falls back to the account.
                        If armed3 <> "" Then
                            alm_gps.Open(cmd_alarm_cid("select id_disp from gps_reg where id_disp = ?", New Object() {armed3}), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        Else
                            alm_gps.Open(cmd_alarm_cid("select cuenta_mst from gps_reg where cuenta_mst = ?", New Object() {cuenta}), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        End If

                        If alm_gps.EOF = True Then
                            ' Values bind to the ? marks strictly by position, so this array must
                            ' follow the column list: backup3 goes to latitud, just3 to longitud,
                            ' GPS3 to receptor, and SOUND3 to linea. The dates come from
                            ' Module1.fecha_mon and Module1.hora_mon, not the local fecha_mon and
                            ' hora_mon. If hora_mon or clean3 cannot be parsed, DateTime.Parse
                            ' throws into the Catch below and hist_dat_gps is skipped.
                            Dim ins_gps As ADODB.Command = cmd_alarm_cid("insert into gps_reg (fecha,hora,fecha_d,hora_d,nom_cuenta,particion,tipo,codigo,descripcion,num_part,cuenta_mst,prioridad,latitud,longitud,receptor,linea,id_disp) values (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", New Object() {Module1.fecha_mon, Format(DateTime.Parse(Module1.hora_mon), "HH:mm:ss"), ready3, Format(DateTime.Parse(clean3), "HH:mm:ss"), mensaje, aa, particion, cod_evento, cta_trad, num_part, cuenta, receptor, backup3, just3, GPS3, SOUND3, armed3})
                            ins_gps.Execute()
                        ElseIf armed3 <> "" Then
                            Dim upd_gps As ADODB.Command = cmd_alarm_cid("update gps_reg set cuenta_mst = ?,nom_cuenta = ?,num_part = ?,particion = ?, fecha = ?,hora = ?,fecha_d = ?,hora_d = ?,latitud = ?,longitud = ?,tipo = ?,codigo = ?, descripcion = ?, id_disp = ? where  id_disp = ?", New Object() {cuenta, mensaje, num_part, aa, Module1.fecha_mon, Format(DateTime.Parse(Module1.hora_mon), "HH:mm:ss"), ready3, Format(DateTime.Parse(clean3), "HH:mm:ss"), backup3, just3, particion, cod_evento, cta_trad, armed3, armed3})
                            upd_gps.Execute()
                        Else
                            ' Here armed3 is "" and the row is matched by account, so id_disp is
                            ' overwritten with "".
                            Dim upd_gps As ADODB.Command = cmd_alarm_cid("update gps_reg set  cuenta_mst = ?,nom_cuenta = ?,num_part = ?,particion = ?, fecha = ?,hora = ?,fecha_d = ?,hora_d = ?,latitud = ?,longitud = ?,tipo = ?,codigo = ?, descripcion = ?, id_disp = ? where cuenta_mst = ?", New Object() {cuenta, mensaje, num_part, aa, Module1.fecha_mon, Format(DateTime.Parse(Module1.hora_mon), "HH:mm:ss"), ready3, Format(DateTime.Parse(clean3), "HH:mm:ss"), backup3, just3, particion, cod_evento, cta_trad, armed3, cuenta})
                            upd_gps.Execute()
                        End If
                        alm_gps.Close()
                        alm_gps = Nothing
                        ' The GPS history entry is written only after the gps_reg insert or update
                        ' has succeeded.
                        hist_dat_gps(cuenta, num_part, mensaje, aa, clean3, ready3, backup3, just3, cod_evento, particion, cta_trad, receptor, GPS3, SOUND3, armed3, Nothing)
                    End If
                Catch ex As Exception
                    ' GPS errors are contained here so the autotest refresh below still runs.
                    Err.Clear()
                    If alm_gps IsNot Nothing AndAlso alm_gps.State > 0 Then alm_gps.Close()
                    eventlog_control.WriteEntry("Alarm CID modulo 2 - hist_dat_gps - " & ex.Message)
                End Try
            End If
            autotest.Open(cmd_alarm_cid("select * from autotest where cuenta_mst = ? and num_part = ?", New Object() {cuenta, num_part}), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' Only a non-synchronous autotest (sincronico stored as "False") is reset. Each event
            ' restarts its timer, setting temp1 to '0' and hor_ini and fecha to the current local
            ' time.
            If Not autotest.EOF AndAlso Not IsDBNull(autotest("sincronico").Value) AndAlso autotest("sincronico").Value.ToString = "False" Then
                Dim upd_autotest As ADODB.Command = cmd_alarm_cid("update autotest set temp1 = '0', hor_ini = ?, fecha = ? where cuenta_mst = ? and num_part = ?", New Object() {Now.ToUniversalTime.ToLocalTime.ToString("HH:mm:ss"), Now.ToUniversalTime.ToLocalTime.ToString("dd/MM/yyyy"), cuenta, num_part})
                upd_autotest.Execute()
            End If
            If autotest IsNot Nothing Then
                If autotest.State > 0 Then
                    autotest.Close()
                End If
                autotest = Nothing
            End If
            ' Normal-path cleanup; the Catch below repeats it for the error path. State > 0 means
            ' the recordset is still open.
            If historial IsNot Nothing Then
                If historial.State > 0 Then
                    historial.Close()
                End If
                historial = Nothing
            End If
        Catch ex As Exception
            Err.Clear()
            If historial IsNot Nothing Then
                If historial.State > 0 Then
                    historial.Close()
                End If
                historial = Nothing
            End If

            If autotest IsNot Nothing Then
                If autotest.State > 0 Then
                    autotest.Close()
                End If
                autotest = Nothing
            End If
            ' Both the event log and errors_log receive the message; errors_log also gets account,
            ' partition, code and description for tracing.
            eventlog_control.WriteEntry("Alarm CID modulo 2 - " & ex.Message)
            errors_log(ex.Message, "Servidor - Module2.0 - hist_dat_gps" & cuenta & " - " & mensaje & " num_part: " & num_part & " codigo: " & cod_evento & " particion:" & aa & " descrip: " & cta_trad)
        End Try


    End Sub

    ''' <summary>
    ''' Builds a parameterised command on the module connection dbs. Each entry of valores fills the
    ''' next ? in sql, so count and order must match the placeholders.
    ''' </summary>
    Private Function cmd_alarm_cid(ByVal sql As String, ByVal valores() As Object) As ADODB.Command
        Dim cmd As ADODB.Command = New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        For Each valor As Object In valores
            ' Concatenating with "" turns any value into a string; Nothing becomes "".
            Dim texto As String = "" & valor
            ' Every value is sent as an input adVarWChar. The size is the text length, but at
            ' least 1: "1234" gives 4, and an empty value gives 1 instead of 0.
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(texto.Length, 1), texto))
        Next
        Return cmd
    End Function

End Module
