' Handles incoming call-id events for an alarm account and records them in the history tables
' through the shared `dbs` connection. `event_call` first looks up the client's station and
' zero-pads the partition number. If the account is listed in `deshabilitada`, it passes the event
' to `cuenta_desh` on a background thread and stops. That thread writes a priority "9"
' disabled-account history entry and resets the account's autotest timer. Otherwise the event's
' route depends on whether the partition exists and whether the station is disabled: it goes
' either to `array_temp_dat_id_m4` or straight to `hist_dat_id`. `val_cuenta_rpt` is a fixed-list
' membership test on four-letter codes.
Imports System.Threading

Partial Module Module2_4
    ''' <summary>
    ''' Runs on the thread started by `event_call` and receives that method's String array as an
    ''' Object array; the values used are slot 0 (account), 1 (padded partition), 2 (event code), 5
    ''' (receptor) and 6 (line).
    ''' </summary>
    Private Sub cuenta_desh(array_desh_m4 As Object())
        'Module cuentas/particiones deshabilitadas
        Dim cuenta_evt_desh = array_desh_m4(0)
        Dim num_part_evt_desh = array_desh_m4(1)
        Dim codigo_evt_desh = array_desh_m4(2)
        Dim recep_evt_desh = array_desh_m4(3)
        Dim prioridad_evt_desh = array_desh_m4(4)
        Dim receptor = array_desh_m4(5)
        Dim linea = array_desh_m4(6)
        Dim hist_part_desh = New ADODB.Recordset
        Dim hist_aut_desh = New ADODB.Recordset
        ' The two inner Try blocks are independent, so a failure in the `particiones` lookup is
        ' logged and the `autotest` reset still runs; the outer Catch only sees errors raised
        ' outside those blocks.
        Try
            Try
                ' Single quotes in account and partition are doubled so each value stays inside
                ' its SQL literal; the partition arrives already zero-padded by `event_call`, for
                ' example "001".
                hist_part_desh.Open("select * from particiones where cuenta_mst = '" & Replace(CStr(cuenta_evt_desh), "'", "''") & "' and num_part = '" & Replace(CStr(num_part_evt_desh), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not hist_part_desh.EOF Then
                    If idioma = "English" Then
                        ' When the partition row exists, the history entry carries priority "9"
                        ' and that row's account and partition names; time and date are formatted
                        ' from the local clock as HH:mm:ss and dd/MM/yyyy.
                        hist_dat_id(cuenta_evt_desh, num_part_evt_desh, codigo_evt_desh, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", hist_part_desh.Fields("nom_cuenta").Value.ToString, hist_part_desh.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System", receptor, linea, Nothing)
                    Else
                        hist_dat_id(cuenta_evt_desh, num_part_evt_desh, codigo_evt_desh, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", hist_part_desh.Fields("nom_cuenta").Value.ToString, hist_part_desh.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema", receptor, linea, Nothing)
                    End If
                Else

                    ' With no partition row, the same disabled-account entry is still written,
                    ' with placeholder names in place of the account and partition names.
                    If idioma = "English" Then
                        hist_dat_id(cuenta_evt_desh, num_part_evt_desh, codigo_evt_desh, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", "NO FOUND", "NO FOUND", Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System", receptor, linea, Nothing)

                    Else
                        hist_dat_id(cuenta_evt_desh, num_part_evt_desh, codigo_evt_desh, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", "NO ENCONTRADO", "NO ENCONTRADO", Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema", receptor, linea, Nothing)
                    End If
                End If
                hist_part_desh.Close()
                ' Setting the variable to Nothing makes the outer Catch skip this recordset
                ' instead of closing it a second time.
                hist_part_desh = Nothing
            Catch ex As Exception
                Err.Clear()
                ' Closes only a recordset that actually opened (State above zero), so a failure
                ' inside Open itself does not raise a second error here.
                If hist_part_desh IsNot Nothing AndAlso hist_part_desh.State > 0 Then hist_part_desh.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - particiones cuenta_desh -  " & cuenta_evt_desh & " num_part: " & num_part_evt_desh & " codigo: " & codigo_evt_desh)
                eventlog_control.WriteEntry("Module2.4 - particiones cuenta_desh " & codigo_evt_desh)
            End Try
            Try
                ' Same account and partition key as the `particiones` query above, this time
                ' against the `autotest` table.
                hist_aut_desh.Open("select * from autotest where cuenta_mst = '" & Replace(CStr(cuenta_evt_desh), "'", "''") & "' and num_part = '" & Replace(CStr(num_part_evt_desh), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not hist_aut_desh.EOF Then
                    If Not IsDBNull(hist_aut_desh.Fields("sincronico").Value) Then
                        ' Only a row whose `sincronico` text is exactly "False" is reset; a null
                        ' or any other value leaves the row untouched. For example, at 14:05:09
                        ' the update sets `temp1` to '0' and `hor_ini` to '14:05:09', with `fecha`
                        ' set to today's date.
                        If hist_aut_desh.Fields("sincronico").Value.ToString = "False" Then
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy") & "' where cuenta_mst = '" & Replace(CStr(cuenta_evt_desh), "'", "''") & "' and num_part = '" & Replace(CStr(num_part_evt_desh), "'", "''") & "'")
                        End If
                    End If
                End If
                hist_aut_desh.Close()
                ' Releasing the reference here keeps the outer Catch from touching this recordset
                ' again.
                hist_aut_desh = Nothing
            Catch ex As Exception
                Err.Clear()
                If hist_aut_desh IsNot Nothing AndAlso hist_aut_desh.State > 0 Then hist_aut_desh.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - autotest cuenta_desh -  " & cuenta_evt_desh & " num_part: " & num_part_evt_desh & " codigo: " & codigo_evt_desh)
                eventlog_control.WriteEntry("Module2.4 - autotest cuenta_desh " & codigo_evt_desh)
            End Try
        Catch ex As Exception
            Err.Clear()
            ' The outer handler closes whichever recordsets are still open and then releases both
            ' references before logging.
            If Not hist_part_desh Is Nothing Then
                If hist_part_desh.State > 0 Then
                    hist_part_desh.Close()
                End If
                hist_part_desh = Nothing
            End If
            If Not hist_aut_desh Is Nothing Then
                If hist_aut_desh.State > 0 Then
                    hist_aut_desh.Close()
                End If
                hist_aut_desh = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - cuenta_desh -  " & cuenta_evt_desh & " num_part: " & num_part_evt_desh & " codigo: " & codigo_evt_desh)
            eventlog_control.WriteEntry("Module2.4 - cuenta_desh " & codigo_evt_desh)
        End Try
    End Sub


    ''' <summary>
    ''' Parameters marked ByVal may be reassigned inside without affecting the caller; the partition
    ''' is rewritten below.
    ''' </summary>
    Private Function event_call(cuenta_evt_call0 As String, ByVal num_part_evt_call0 As String, codigo_evt_call0 As String, us_zn_evt_call0 As String, canal_evt_call0 As String, ByVal receptor_evt_call0 As String, ByVal linea_evt_call0 As String) As Boolean
        Dim hist_est_call = New ADODB.Recordset
        Dim temp_part_part = New ADODB.Recordset
        Dim hist_part_call = New ADODB.Recordset
        Dim hist_est_desh As ADODB.Recordset = Nothing
        Dim num_estac_call As String
        Try
            Dim contador_part_recep As Integer
            ' The station number stays "0" in three cases: the client row is missing, its
            ' `estacion` is null or empty, or no `estaciones` row has that number. Otherwise it is
            ' the client's own station value.
            hist_est_call.Open("select cuenta,estacion from cliente where cuenta = '" & Replace(cuenta_evt_call0, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not hist_est_call.EOF Then
                If Not IsDBNull(hist_est_call.Fields("estacion").Value) And hist_est_call.Fields("estacion").Value.ToString <> "" Then
                    Dim hist_est = New ADODB.Recordset
                    ' The station number is concatenated without quotes, so this lookup compares
                    ' it as a number.
                    hist_est.Open("select * from estaciones where numero = " & hist_est_call.Fields("estacion").Value.ToString, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If hist_est.EOF Then
                        num_estac_call = "0"
                    Else
                        num_estac_call = hist_est_call.Fields("estacion").Value.ToString
                    End If
                    hist_est.Close()
                Else
                    num_estac_call = "0"

                End If
            Else
                num_estac_call = "0"
            End If
            hist_est_call.Close()

            ' CInt raises on a non-numeric partition, which sends control to the Catch below. A
            ' partition of "0" is treated as partition 1, so it ends up as "001".
            contador_part_recep = CInt(num_part_evt_call0)
            If contador_part_recep = 0 Then contador_part_recep = 1
            ' The digits are zero-padded to three digits. For example, "3"
            ' becomes "003" and "12" becomes "012". Because the parameter is ByVal, the caller's
            ' value is unchanged.
            num_part_evt_call0 = Format(contador_part_recep, "000")

            ' Being listed in `deshabilitada` means the account is disabled, whatever the
            ' partition.
            temp_part_part.Open("select cuenta_mst from deshabilitada where cuenta_mst ='" & Replace(cuenta_evt_call0, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not temp_part_part.EOF Then   'Validando si esta cuenta_Cta_desh_m4 esta deshabilitada
                ' The array has eight slots, but only slots 0 to 6 are filled. Their order matches
                ' what `cuenta_desh` reads, so the two layouts must change together.
                Dim array_deshab_call(7) As String
                array_deshab_call(0) = cuenta_evt_call0
                array_deshab_call(1) = num_part_evt_call0
                array_deshab_call(2) = codigo_evt_call0
                array_deshab_call(3) = us_zn_evt_call0
                array_deshab_call(4) = canal_evt_call0
                array_deshab_call(5) = receptor_evt_call0
                array_deshab_call(6) = linea_evt_call0
                ' `thread_evento_m4` is a module-level field; each disabled-account event replaces
                ' the reference, while earlier threads keep running. The String array is accepted
                ' as Object() through array covariance.
                thread_evento_m4 = New System.Threading.Thread(AddressOf cuenta_desh)
                thread_evento_m4.Start(array_deshab_call)
                ' Closing before Exit Function is required, because the exit skips the Close that
                ' follows the If block.
                temp_part_part.Close()
                Exit Function
            End If
            temp_part_part.Close()

            ' The padded partition is used here, so the query looks for the stored form such as
            ' "003", not "3".
            hist_part_call.Open("select cuenta_mst,nom_cuenta,num_part,particion from particiones where cuenta_mst ='" & Replace(cuenta_evt_call0, "'", "''") & "' and num_part = '" & num_part_evt_call0 & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            'Se valida que la cuenta se encuentre en particiones y se pueda registrar el evento para la respectiva partición según el evento recibido
            If hist_part_call.EOF Then
                hist_est_desh = New ADODB.Recordset
                ' Stations listed in `deshabilita_est` are disabled. The station number is quoted,
                ' so a client without a station looks up "0".
                hist_est_desh.Open("select * from deshabilita_est where numero = '" & num_estac_call & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' EOF means the station is not disabled, so the event goes to
                ' `array_temp_dat_id_m4` with priority "3" and placeholder names. Its description
                ' joins code and channel, for example code "A1" on channel "2" gives "A1 - (2)".
                If hist_est_desh.EOF Then  'VALIDANDO ESTACION HABILITADA
                    If idioma = "English" Then

                        array_temp_dat_id_m4(cuenta_evt_call0, "NO FOUND", "NO FOUND", "DETECTION PHONE", "3", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, num_estac_call, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing)
                    Else
                        array_temp_dat_id_m4(cuenta_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", "DETECCION TELEFONICA", "3", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, num_estac_call, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing)
                    End If
                Else
                    ' With a disabled station, the event is written straight to history with a
                    ' dispatch text saying no procedure was selected.
                    If idioma = "English" Then
                        hist_dat_id(cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "3", "CALL ID - " & codigo_evt_call0, "NO FOUND", "NO FOUND", Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing)

                    Else
                        hist_dat_id(cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "3", "CALL ID - " & codigo_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing)
                    End If
                End If
                hist_est_desh.Close()
            Else
                ' The partition exists, so the same two branches follow, using priority "8" and
                ' the partition row's real account and partition names.
                hist_est_desh = New ADODB.Recordset
                hist_est_desh.Open("select * from deshabilita_est where numero = '" & num_estac_call & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If hist_est_desh.EOF Then  'VALIDANDO ESTACION HABILITADA
                    If idioma = "English" Then
                        array_temp_dat_id_m4(cuenta_evt_call0, hist_part_call.Fields("nom_cuenta").Value.ToString, hist_part_call.Fields("particion").Value.ToString, "DETECTION PHONE", "8", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, num_estac_call, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing)
                    Else
                        array_temp_dat_id_m4(cuenta_evt_call0, hist_part_call.Fields("nom_cuenta").Value.ToString, hist_part_call.Fields("particion").Value.ToString, "DETECCION TELEFONICA", "8", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, num_estac_call, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing)
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id(cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "8", "CALL ID - " & codigo_evt_call0, hist_part_call.Fields("nom_cuenta").Value.ToString, hist_part_call.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing)


                    Else
                        hist_dat_id(cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "8", "CALL ID - " & codigo_evt_call0, hist_part_call.Fields("nom_cuenta").Value.ToString, hist_part_call.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing)
                    End If
                End If
                hist_est_desh.Close()
            End If
            ' The partition recordset stays open until here because both branches above read its
            ' `nom_cuenta` and `particion` fields.
            hist_part_call.Close()

        Catch ex As Exception
            ' Unlike `cuenta_desh`, this handler writes only to `errors_log` and not to the event
            ' log. If the failure came after padding, the logged partition is the padded value.
            Err.Clear()
            If hist_est_desh IsNot Nothing AndAlso hist_est_desh.State > 0 Then hist_est_desh.Close()
            If Not temp_part_part Is Nothing Then
                If temp_part_part.State > 0 Then
                    temp_part_part.Close()
                End If
                temp_part_part = Nothing
            End If
            If Not hist_part_call Is Nothing Then
                If hist_part_call.State > 0 Then
                    hist_part_call.Close()
                End If
                hist_part_call = Nothing
            End If
            If Not hist_est_call Is Nothing Then
                If hist_est_call.State > 0 Then
                    hist_est_call.Close()
                End If
                hist_est_call = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - event_call -  " & cuenta_evt_call0 & " num_part: " & num_part_evt_call0 & " codigo: " & codigo_evt_call0)
        End Try
    End Function

    ''' <summary>
    ''' Returns True only for the seven four-letter codes listed below and False for any other text.
    ''' A Nothing argument also gives False, because VB string equality treats Nothing as an empty
    ''' string.
    ''' </summary>
    Private Function val_cuenta_rpt(ByVal text_m4 As String) As Boolean
        Try
            If text_m4 = "ATNR" Then
                val_cuenta_rpt = True
            ElseIf text_m4 = "APNR" Then
                val_cuenta_rpt = True
            ElseIf text_m4 = "CINR" Then
                val_cuenta_rpt = True
            ElseIf text_m4 = "TIEX" Then
                val_cuenta_rpt = True
            ElseIf text_m4 = "CINB" Then
                val_cuenta_rpt = True
            ElseIf text_m4 = "INOP" Then
                val_cuenta_rpt = True
            ElseIf text_m4 = "CIOP" Then
                val_cuenta_rpt = True
            Else
                val_cuenta_rpt = False
            End If
        Catch ex As Exception
            Err.Clear()
            ' Any exception during the comparisons yields False, so the caller always gets a
            ' Boolean answer.
            val_cuenta_rpt = False
        End Try
    End Function
End Module
