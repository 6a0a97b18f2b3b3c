Imports System.Threading
Imports ADODB
Imports System.Security.Cryptography
Imports System.Data.SqlClient

Partial Module Module2_6

    ''' <summary>
    ''' Records caller-ID detections and events for accounts found in the deshabilitada table.
    ''' event_call resolves the account's station, normalises the partition number and checks
    ''' deshabilitada. A disabled account is handed to cuenta_desh on a new thread, which writes a
    ''' history record and restarts the account's autotest row. Any other account is recorded either
    ''' as pending through temp_dat_id_m6 or as history through hist_dat_id, depending on the
    ''' partition and station lookups. Every method works over the shared dbs connection, and the
    ''' idioma setting picks English or Spanish text. val_cuenta_rpt is a separate check against a
    ''' fixed set of four-letter codes.
    ''' </summary>
    Private Sub cuenta_desh(ByVal array_desh_m6 As Object())
        ' The array is built by event_call in this order: account, padded partition, code,
        ' zone/user, channel, receptor, line. The slots are read by position, so both sides must
        ' keep the same order.
        Dim cuenta_desh_m6 = array_desh_m6(0)
        Dim num_particion_m6 = array_desh_m6(1)
        Dim codigo_m6 = array_desh_m6(2)
        Dim smtp_m6 = array_desh_m6(3)
        Dim servidor_correo_m6 = array_desh_m6(4)
        Dim receptor_m6 = array_desh_m6(5)
        Dim linea_m6 = array_desh_m6(6)
        Dim rs_deshm6 As New Recordset
        Dim rs_auto_deshm6 As New Recordset
        Try
            Try
                ' num_part is matched as text, so the padded form from event_call (for example
                ' "001") must match how particiones stores it.
                rs_deshm6.Open("select * from particiones where cuenta_mst = '" & Replace(CStr(cuenta_desh_m6), "'", "''") & "' and num_part = '" & Replace(CStr(num_particion_m6), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If Not rs_deshm6.EOF Then
                    ' Only the exact string "English" selects English text; any other value of
                    ' idioma gives the Spanish wording.
                    If idioma = "English" Then
                        ' The event is always written straight to history with "9" in the fifth
                        ' slot, so it never goes pending. Time and date are taken as separate
                        ' HH:mm:ss and dd/MM/yyyy strings in local time.
                        hist_dat_id({cuenta_desh_m6, num_particion_m6, codigo_m6, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", rs_deshm6.Fields("nom_cuenta").Value.ToString, rs_deshm6.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", receptor_m6, linea_m6, Nothing})
                    Else
                        hist_dat_id({cuenta_desh_m6, num_particion_m6, codigo_m6, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", rs_deshm6.Fields("nom_cuenta").Value.ToString, rs_deshm6.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", receptor_m6, linea_m6, Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        ' With no partition row, the account and partition name slots get a
                        ' placeholder, so the history record is still written.
                        hist_dat_id({cuenta_desh_m6, num_particion_m6, codigo_m6, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", "NO FOUND", "NO FOUND", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", receptor_m6, linea_m6, Nothing})
                    Else
                        hist_dat_id({cuenta_desh_m6, num_particion_m6, codigo_m6, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", "NO ENCONTRADO", "NO ENCONTRADO", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", receptor_m6, linea_m6, Nothing})
                    End If
                End If
                ' The recordset is closed and cleared here, so the Catch below only closes it if
                ' this point was never reached.
                rs_deshm6.Close()
                rs_deshm6 = Nothing
            Catch ex As Exception
                ' This inner Catch logs the error and carries on, so the autotest reset below
                ' still runs when the history write fails.
                Err.Clear()
                If rs_deshm6 IsNot Nothing AndAlso rs_deshm6.State > 0 Then rs_deshm6.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.6 - particiones cuenta_desh -  " & cuenta_desh_m6 & " num_part: " & num_particion_m6 & " codigo: " & codigo_m6)
                eventlog_control.WriteEntry("Module2.6 - particiones cuenta_desh " & codigo_m6)
            End Try
            Try
                rs_auto_deshm6.Open("select * from autotest where cuenta_mst = '" & Replace(CStr(cuenta_desh_m6), "'", "''") & "' and num_part = '" & Replace(CStr(num_particion_m6), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If Not rs_auto_deshm6.EOF Then
                    ' The reset happens only when sincronico is non-null and its text is "False".
                    ' A null value or "True" leaves the row as it is.
                    If Not IsDBNull(rs_auto_deshm6.Fields("sincronico").Value) Then
                        If rs_auto_deshm6.Fields("sincronico").Value.ToString = "False" Then
                            ' Setting temp1 to '0' and stamping hor_ini and fecha with the current
                            ' time restarts the account's self-test timing from this event.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & Replace(CStr(cuenta_desh_m6), "'", "''") & "' and num_part = '" & Replace(CStr(num_particion_m6), "'", "''") & "'")
                        End If
                    End If
                End If
                rs_auto_deshm6.Close()
                rs_auto_deshm6 = Nothing
            Catch ex As Exception
                Err.Clear()
                If rs_auto_deshm6 IsNot Nothing AndAlso rs_auto_deshm6.State > 0 Then rs_auto_deshm6.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.6 - autotest cuenta_desh -  " & cuenta_desh_m6 & " num_part: " & num_particion_m6 & " codigo: " & codigo_m6)
                eventlog_control.WriteEntry("Module2.6 - autotest cuenta_desh " & codigo_m6)
            End Try
        Catch ex As Exception
            ' State > 0 means the recordset is still open (ADO's closed state is 0), so only open
            ' recordsets are closed before the error is logged.
            Err.Clear()
            If rs_deshm6 IsNot Nothing Then
                If rs_deshm6.State > 0 Then
                    rs_deshm6.Close()
                End If
                rs_deshm6 = Nothing
            End If
            If rs_auto_deshm6 IsNot Nothing Then
                If rs_auto_deshm6.State > 0 Then
                    rs_auto_deshm6.Close()
                End If
                rs_auto_deshm6 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - cuenta_desh -  " & cuenta_desh_m6 & " num_part: " & num_particion_m6 & " codigo: " & codigo_m6)
            eventlog_control.WriteEntry("Module2.6 - cuenta_desh " & codigo_m6)
        End Try
    End Sub

    ''' <summary>
    ''' One module-level field is shared by all calls. Each disabled-account event replaces the
    ''' reference with a new thread, and earlier threads keep running on their own.
    ''' </summary>
    Dim thread_evento_m6 As Thread


    ''' <summary>
    ''' Resolves the station, then either hands a disabled account to cuenta_desh or records the
    ''' call. The record goes to temp_dat_id_m6 as pending, or to hist_dat_id as history when
    ''' deshabilita_est has a row for the station.
    ''' </summary>
    Friend Function event_call(ByVal cuenta_evt_call0 As String, ByVal num_part_evt_call0 As String, ByVal codigo_evt_call0 As String, ByVal us_zn_evt_call0 As String, ByVal canal_evt_call0 As String, ByVal receptor_evt_call0 As String, ByVal linea_evt_call0 As String) As Boolean
        Dim rs_est_cl_call0 As New Recordset
        Dim estac_call0 As String
        Dim rs_desh_call0 As New Recordset
        Dim rs_part_call0 As New Recordset
        Dim rs_des_est_call0 As Recordset = Nothing
        Try
            rs_est_cl_call0.Open("select cuenta,estacion from cliente where cuenta = '" & Replace(cuenta_evt_call0, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Not rs_est_cl_call0.EOF Then
                ' And evaluates both sides. A DBNull value gives "" from ToString, so a null
                ' station reaches the Else branch without throwing.
                If Not IsDBNull(rs_est_cl_call0.Fields("estacion").Value) And rs_est_cl_call0.Fields("estacion").Value.ToString <> "" Then
                    Dim rs = New Recordset
                    ' The station number is concatenated unquoted, so estaciones.numero is
                    ' compared as a number.
                    rs.Open("select * from estaciones where numero = " & rs_est_cl_call0.Fields("estacion").Value.ToString, dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    ' The station falls back to "0" in three cases: no cliente row, a blank
                    ' station, or a station missing from estaciones. The later deshabilita_est
                    ' lookup then searches for "0".
                    If rs.EOF Then
                        estac_call0 = "0"
                    Else
                        estac_call0 = rs_est_cl_call0.Fields("estacion").Value.ToString
                    End If
                    rs.Close()
                Else
                    estac_call0 = "0"
                End If
            Else
                estac_call0 = "0"
            End If
            rs_est_cl_call0.Close()
            Dim num_part_int_call0 As Integer
            ' This is an implicit String-to-Integer conversion, and non-numeric input throws into
            ' the Catch. Trace: "0" becomes 1, then "001"; "3" becomes "003"; "12" becomes "012".
            num_part_int_call0 = num_part_evt_call0
            If num_part_int_call0 = 0 Then
                num_part_int_call0 = 1
            End If
            num_part_evt_call0 = Format(num_part_int_call0, "000")
            ' The disabled-account check runs before the partition lookup, so a disabled account
            ' never reaches the pending or history paths below.
            rs_desh_call0.Open("select cuenta_mst from deshabilitada where cuenta_mst ='" & Replace(cuenta_evt_call0, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Not rs_desh_call0.EOF Then
                Dim array_desh = {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, us_zn_evt_call0, canal_evt_call0, receptor_evt_call0, linea_evt_call0, Nothing}
                ' cuenta_desh runs on its own thread with the same dbs connection, so event_call
                ' does not wait for the history write or the autotest update.
                thread_evento_m6 = New Thread(AddressOf cuenta_desh)
                thread_evento_m6.Start(array_desh)
                rs_desh_call0.Close()
                ' Exit Function skips the normal recording below. This recordset is closed just
                ' above, and the station recordset was closed earlier.
                Exit Function
            End If
            rs_desh_call0.Close()
            ' This looks up partition names for the padded number. No row means the event is
            ' recorded with placeholders and "3" in the fifth slot instead of "8".
            rs_part_call0.Open("select cuenta_mst,nom_cuenta,num_part,particion from particiones where cuenta_mst ='" & Replace(cuenta_evt_call0, "'", "''") & "' and num_part = '" & Replace(num_part_evt_call0, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If rs_part_call0.EOF Then
                rs_des_est_call0 = New Recordset
                ' A row in deshabilita_est for the resolved station turns the event into
                ' auto-dispatched history. Otherwise it stays pending for an operator.
                rs_des_est_call0.Open("select * from deshabilita_est where numero = '" & Replace(estac_call0, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If rs_des_est_call0.EOF Then
                    If idioma = "English" Then
                        ' For pending records, the channel is appended to the code in parentheses.
                        ' For example, code "5551234" on channel "2" gives "5551234 - (2)".
                        temp_dat_id_m6({cuenta_evt_call0, "NO FOUND", "NO FOUND", "DETECTION PHONE", "3", codigo_evt_call0 + " - (" + canal_evt_call0 + ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estac_call0, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    Else
                        temp_dat_id_m6({cuenta_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", "DETECCION TELEFONICA", "3", codigo_evt_call0 + " - (" + canal_evt_call0 + ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estac_call0, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        ' The history variant keeps the bare "CALL ID - code" text and names the
                        ' automatic dispatch with no procedure selected.
                        hist_dat_id({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "3", "CALL ID - " & codigo_evt_call0, "NO FOUND", "NO FOUND", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing})
                    Else
                        hist_dat_id({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "3", "CALL ID - " & codigo_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing})
                    End If
                End If
                rs_des_est_call0.Close()
            Else
                rs_des_est_call0 = New Recordset
                rs_des_est_call0.Open("select * from deshabilita_est where numero = '" & Replace(estac_call0, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If rs_des_est_call0.EOF Then
                    If idioma = "English" Then
                        ' With a known partition, the account name and partition name come from
                        ' the particiones row and the fifth slot is "8".
                        temp_dat_id_m6({cuenta_evt_call0, rs_part_call0.Fields("nom_cuenta").Value.ToString, rs_part_call0.Fields("particion").Value.ToString, "DETECTION PHONE", "8", codigo_evt_call0 + " - (" + canal_evt_call0 + ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estac_call0, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    Else
                        temp_dat_id_m6({cuenta_evt_call0, rs_part_call0.Fields("nom_cuenta").Value.ToString, rs_part_call0.Fields("particion").Value.ToString, "DETECCION TELEFONICA", "8", codigo_evt_call0 + " - (" + canal_evt_call0 + ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estac_call0, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "8", "CALL ID - " & codigo_evt_call0, rs_part_call0.Fields("nom_cuenta").Value.ToString, rs_part_call0.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing})
                    Else
                        hist_dat_id({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "8", "CALL ID - " & codigo_evt_call0, rs_part_call0.Fields("nom_cuenta").Value.ToString, rs_part_call0.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing})
                    End If
                End If
                rs_des_est_call0.Close()
            End If
            rs_part_call0.Close()
        Catch ex As Exception
            ' Unlike cuenta_desh, this Catch writes only to errors_log and adds no event log
            ' entry. A failed call leaves no pending or history record.
            Err.Clear()
            If rs_des_est_call0 IsNot Nothing AndAlso rs_des_est_call0.State > 0 Then rs_des_est_call0.Close()
            If rs_desh_call0 IsNot Nothing Then
                If rs_desh_call0.State > 0 Then
                    rs_desh_call0.Close()
                End If
                rs_desh_call0 = Nothing
            End If
            If rs_part_call0 IsNot Nothing Then
                If rs_part_call0.State > 0 Then
                    rs_part_call0.Close()
                End If
                rs_part_call0 = Nothing
            End If
            If rs_est_cl_call0 IsNot Nothing Then
                If rs_est_cl_call0.State > 0 Then
                    rs_est_cl_call0.Close()
                End If
                rs_est_cl_call0 = Nothing
            End If
            ' The partition logged here may already be the padded form, depending on how far the
            ' code got before the error.
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - event_call -  " & cuenta_evt_call0 & " num_part: " & num_part_evt_call0 & " codigo: " & codigo_evt_call0)
        End Try
    End Function

    ''' <summary>
    ''' Returns True only for seven exact, case-sensitive codes. Any other text, including Nothing
    ''' or a lower-case code, returns False.
    ''' </summary>
    Private Function val_cuenta_rpt(ByVal text_m6 As String) As Boolean
        Try
            If text_m6 = "ATNR" Then
                Return True
            End If
            If text_m6 = "APNR" Then
                Return True
            End If
            If text_m6 = "CINR" Then
                Return True
            End If
            If text_m6 = "TIEX" Then
                Return True
            End If
            If text_m6 = "CINB" Then
                Return True
            End If
            If text_m6 = "INOP" Then
                Return True
            End If
            If text_m6 = "CIOP" Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Err.Clear()
            Return False
        End Try
    End Function

End Module
