Imports System.Threading
Imports System.ServiceProcess
Imports System.Configuration.Install

Partial Module Module2_4
    ''' <summary>
    ''' Holds only the most recently started cuenta_desh thread; each disabled-account event
    ''' overwrites it, so earlier threads keep running without a reference here and nothing in this
    ''' module waits on them.
    ''' </summary>
    Dim thread_evento_m4 As Thread
    ''' <summary>
    ''' Runs on its own thread, started by event_call with a positional array: account, padded
    ''' partition, event code, us_zn, canal, receptor, line, then Nothing. It writes one history
    ''' record marking the account as disabled, then restarts the account's self-test timer. Each of
    ''' the two steps has its own Try, so a failure in the first still lets the second run.
    ''' </summary>
    Private Sub cuenta_desh(array_desh_m4 As Object())
        ' Slot order must match the array built in event_call; index 7 is never read.
        Dim codigo_desh_m4 As Object = array_desh_m4(0), num_part_desh_m4 As Object = array_desh_m4(1), evento_dats_desh_m4 As Object = array_desh_m4(2), us_zn_desh_m4 As Object = array_desh_m4(3), canal_desh_m4 As Object = array_desh_m4(4), receptor_desh_m4 As Object = array_desh_m4(5), linea_desh_m4 As Object = array_desh_m4(6)
        Dim rs_particiones_desh_m4 As New ADODB.Recordset
        Dim rs_autotest_TEMP_desh_m4 As New ADODB.Recordset
        Try
            Try
                ' The account code has single quotes doubled, but the partition is concatenated as
                ' is, so it must already be the three-digit string from event_call.
                rs_particiones_desh_m4.Open("select * from particiones where cuenta_mst = '" & Replace(CStr(codigo_desh_m4), "'", "''") & "' and num_part = '" & num_part_desh_m4 & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                ' Only the first matching partition row is read; its nom_cuenta and particion fill
                ' the two name slots of the history record, and the "not found" texts stand in
                ' when no row exists.
                If rs_particiones_desh_m4.EOF = False Then
                    If idioma = "English" Then
                        ' hist_dat_id slot order: account, partition, event code, description,
                        ' "9", description, account name, partition name, time, date, dispatcher
                        ' text, receptor, line. Now.ToUniversalTime.ToLocalTime gives local time,
                        ' so at 9:05:03 in the morning the time slot reads "09:05:03".
                        hist_dat_id({codigo_desh_m4, num_part_desh_m4, evento_dats_desh_m4, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", rs_particiones_desh_m4.Fields("nom_cuenta").Value.ToString, rs_particiones_desh_m4.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", receptor_desh_m4, linea_desh_m4,
                                    Nothing})
                    Else
                        ' Same slot layout as the English branch; only the texts differ.
                        hist_dat_id({codigo_desh_m4, num_part_desh_m4, evento_dats_desh_m4, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", rs_particiones_desh_m4.Fields("nom_cuenta").Value.ToString, rs_particiones_desh_m4.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", receptor_desh_m4, linea_desh_m4,
                                    Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id({codigo_desh_m4, num_part_desh_m4, evento_dats_desh_m4, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", "NO FOUND", "NO FOUND", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", receptor_desh_m4, linea_desh_m4,
                                    Nothing})
                    Else
                        hist_dat_id({codigo_desh_m4, num_part_desh_m4, evento_dats_desh_m4, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", "NO ENCONTRADO", "NO ENCONTRADO", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", receptor_desh_m4, linea_desh_m4,
                                    Nothing})
                    End If
                End If
                rs_particiones_desh_m4.Close()
                ' Setting the variable to Nothing makes the outer handler skip this recordset.
                rs_particiones_desh_m4 = Nothing
            Catch ex As Exception
                ' Errors in the history step are logged to both the error log and the event log,
                ' then swallowed, so the self-test step still runs.
                Err.Clear()
                If rs_particiones_desh_m4 IsNot Nothing AndAlso rs_particiones_desh_m4.State > 0 Then rs_particiones_desh_m4.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - particiones cuenta_desh -  " & codigo_desh_m4 & " num_part: " & num_part_desh_m4 & " codigo: " & evento_dats_desh_m4)
                eventlog_control.WriteEntry("Module2.4 - particiones cuenta_desh " & evento_dats_desh_m4)
            End Try

            Try
                rs_autotest_TEMP_desh_m4.Open("select * from autotest where cuenta_mst = '" & Replace(CStr(codigo_desh_m4), "'", "''") & "' and num_part = '" & num_part_desh_m4 & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' The reset happens only when an autotest row exists, its sincronico value is not
                ' null, and that value's text is exactly "False". A Boolean False prints as
                ' "False"; a null is skipped.
                If rs_autotest_TEMP_desh_m4.EOF = False Then
                    If IsDBNull(rs_autotest_TEMP_desh_m4.Fields("sincronico").Value) = False Then
                        If rs_autotest_TEMP_desh_m4.Fields("sincronico").Value.ToString = "False" Then
                            ' The update sets temp1 to '0' and sets hor_ini and fecha to the
                            ' current local time and date. It applies to every autotest row for
                            ' this account and partition, not just the first one read.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & Replace(CStr(codigo_desh_m4), "'", "''") & "' and num_part = '" & num_part_desh_m4 & "'")
                        End If
                    End If
                End If
                rs_autotest_TEMP_desh_m4.Close()
                rs_autotest_TEMP_desh_m4 = Nothing
            Catch ex As Exception
                Err.Clear()
                If rs_autotest_TEMP_desh_m4 IsNot Nothing AndAlso rs_autotest_TEMP_desh_m4.State > 0 Then rs_autotest_TEMP_desh_m4.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - autotest cuenta_desh -  " & codigo_desh_m4 & " num_part: " & num_part_desh_m4 & " codigo: " & evento_dats_desh_m4)
                eventlog_control.WriteEntry("Module2.4 - autotest cuenta_desh " & evento_dats_desh_m4)
            End Try

        Catch ex As Exception
            ' Reached only for errors raised outside the two inner Try blocks. Before logging, it
            ' closes any recordset still open (State > 0).
            Err.Clear()
            If rs_particiones_desh_m4 Is Nothing = False Then
                If rs_particiones_desh_m4.State > 0 Then rs_particiones_desh_m4.Close()
                rs_particiones_desh_m4 = Nothing
            End If
            If rs_autotest_TEMP_desh_m4 Is Nothing = False Then
                If rs_autotest_TEMP_desh_m4.State > 0 Then rs_autotest_TEMP_desh_m4.Close()
                rs_autotest_TEMP_desh_m4 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - cuenta_desh -  " & codigo_desh_m4 & " num_part: " & num_part_desh_m4 & " codigo: " & evento_dats_desh_m4)
            eventlog_control.WriteEntry("Module2.4 - cuenta_desh " & evento_dats_desh_m4)
        End Try
    End Sub
    ''' <summary>
    ''' Handles one phone-detection call. It resolves the account's station and normalises the
    ''' partition. A disabled account is handed to cuenta_desh on a new thread and the function
    ''' returns at once. Otherwise the partition lookup picks code "3" (not found) or "8" (found). A
    ''' row in deshabilita_est for the station sends the event straight to history through
    ''' hist_dat_id; no row queues it through array_temp_dat_id_m4.
    ''' </summary>
    Friend Function event_call(cuenta_evt_call0 As String, num_part_evt_call0 As String, codigo_evt_call0 As String, us_zn_evt_call0 As String, canal_evt_call0 As String, receptor_evt_call0 As String,
                             linea_evt_call0 As String) As Boolean

        Dim rs_cliente_evt_call0 As New ADODB.Recordset
        Dim rs_desh_evt_call0 As New ADODB.Recordset
        Dim rs_part_evt_call0 As New ADODB.Recordset
        Dim rs_desh_est As ADODB.RecordsetClass = Nothing
        Dim rs_desh_est_evt_call0 As ADODB.RecordsetClass = Nothing

        Dim num_estacion As String

        Try
            ' num_estacion keeps the client's estacion only if the client exists, estacion is
            ' non-null and non-empty, and estaciones has that numero. Every other case yields "0".
            ' Example: estacion 12 with an estaciones row 12 gives "12"; without that row it gives
            ' "0".
            rs_cliente_evt_call0.Open("select cuenta,estacion from cliente where cuenta = '" & Replace(cuenta_evt_call0, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If rs_cliente_evt_call0.EOF = False Then
                If IsDBNull(rs_cliente_evt_call0.Fields("estacion").Value) = False And rs_cliente_evt_call0.Fields("estacion").Value.ToString = "" = False Then

                    Dim rs_estaciones As New ADODB.RecordsetClass
                    ' The estacion value goes in unquoted, so a non-numeric value makes the query
                    ' fail and jumps to the handler with nothing recorded.
                    rs_estaciones.Open("select * from estaciones where numero = " & rs_cliente_evt_call0.Fields("estacion").Value.ToString, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rs_estaciones.EOF = True Then
                        num_estacion = "0"
                    Else
                        num_estacion = rs_cliente_evt_call0.Fields("estacion").Value.ToString
                    End If
                    rs_estaciones.Close()
                Else
                    num_estacion = "0"
                End If
            Else
                num_estacion = "0"
            End If
            rs_cliente_evt_call0.Close()

            ' CInt throws on a non-numeric partition, sending control to the handler. Nothing for
            ' an Integer is 0, so partition 0 becomes 1.
            Dim num_part_temp As Integer = CInt(num_part_evt_call0)
            'Módulo de particiones
            If num_part_temp = Nothing = True Then
                num_part_temp = 1
            End If
            ' Zero-padded to three digits: 1 becomes "001" and 12 becomes
            ' "012", the form Receiber.2.vb passes and particiones stores.
            num_part_evt_call0 = Format(num_part_temp, "000")
            'Fin módulo de particiones

            rs_desh_evt_call0.Open("select cuenta_mst from deshabilitada where cuenta_mst ='" & Replace(cuenta_evt_call0, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' The disabled check happens before the partition lookup, so disabled accounts never
            ' reach the queue or the code "3"/"8" history records.
            If rs_desh_evt_call0.EOF = False Then '# Cuenta deshabilitada - Envia a tramitar Zona 
                ' A String array is passed where cuenta_desh expects Object(); VB array covariance
                ' allows this. Keep the slot order in step with cuenta_desh's unpacking.
                Dim array_desh_m4 As String() = {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, us_zn_evt_call0, canal_evt_call0, receptor_evt_call0, linea_evt_call0, Nothing}
                thread_evento_m4 = New Threading.Thread(AddressOf cuenta_desh)
                thread_evento_m4.Start(array_desh_m4)
                rs_desh_evt_call0.Close()
                Exit Function
            End If
            rs_desh_evt_call0.Close()

            rs_part_evt_call0.Open("select cuenta_mst,nom_cuenta,num_part,particion from particiones where cuenta_mst ='" & Replace(cuenta_evt_call0, "'", "''") & "' and num_part = '" & num_part_evt_call0 & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If rs_part_evt_call0.EOF = True Then '# Partición no encontrada
                rs_desh_est_evt_call0 = New ADODB.RecordsetClass
                ' Here the station number is quoted as text, unlike the numeric estaciones query.
                ' An unresolved station is looked up as '0'.
                rs_desh_est_evt_call0.Open("select * from deshabilita_est where numero = '" & num_estacion & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_desh_est_evt_call0.EOF = True Then
                    If idioma = "English" Then 'Idioma Sistema
                        ' array_temp_dat_id_m4 slot order differs from hist_dat_id: account,
                        ' account name, partition name, description, code, code with channel,
                        ' caller-id text, partition, station, two empty slots, receptor, line,
                        ' empty. With codigo "100" and canal "2", the slots read "100 - (2)" and
                        ' "CALL ID - 100".
                        array_temp_dat_id_m4({cuenta_evt_call0, "NO FOUND", "NO FOUND", "DETECTION PHONE", "3", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, num_estacion, "", "", receptor_evt_call0, linea_evt_call0, "",
                                         Nothing})
                    Else
                        array_temp_dat_id_m4({cuenta_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", "DETECCION TELEFONICA", "3", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, num_estacion, "", "", receptor_evt_call0, linea_evt_call0, "",
                                             Nothing})
                    End If
                Else
                    If idioma = "English" Then 'Idioma Sistema
                        ' Goes to history stamped with the current local time and date, bypassing
                        ' the queue, with dispatcher text noting that no procedure was selected.
                        hist_dat_id({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "3", "CALL ID - " & codigo_evt_call0, "NO FOUND", "NO FOUND", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing})
                    Else
                        hist_dat_id({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "3", "CALL ID - " & codigo_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing})
                    End If
                End If
                rs_desh_est_evt_call0.Close()
            Else
                rs_desh_est = New ADODB.RecordsetClass
                rs_desh_est.Open("select * from deshabilita_est where numero = '" & num_estacion & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_desh_est.EOF = True Then
                    If idioma = "English" Then 'Idioma Sistema
                        ' The partition names are read here, while rs_part_evt_call0 is still
                        ' open; it closes only after the station branch.
                        array_temp_dat_id_m4({cuenta_evt_call0, rs_part_evt_call0.Fields("nom_cuenta").Value.ToString, rs_part_evt_call0.Fields("particion").Value.ToString, "DETECTION PHONE", "8", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, num_estacion, "", "", receptor_evt_call0, linea_evt_call0, "",
                                         Nothing})
                    Else
                        array_temp_dat_id_m4({cuenta_evt_call0, rs_part_evt_call0.Fields("nom_cuenta").Value.ToString, rs_part_evt_call0.Fields("particion").Value.ToString, "DETECCION TELEFONICA", "8", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, num_estacion, "", "", receptor_evt_call0, linea_evt_call0, "",
                                         Nothing})
                    End If
                Else
                    If idioma = "English" Then 'Idioma Sistema
                        hist_dat_id({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "8", "CALL ID - " & codigo_evt_call0, rs_part_evt_call0.Fields("nom_cuenta").Value.ToString, rs_part_evt_call0.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing})
                    Else
                        hist_dat_id({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "8", "CALL ID - " & codigo_evt_call0, rs_part_evt_call0.Fields("nom_cuenta").Value.ToString, rs_part_evt_call0.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing})
                    End If
                End If
                ' rs_estaciones and the two deshabilita_est recordsets are local to their branches
                ' and are not cleaned up by the handler below.
                rs_desh_est.Close()
            End If
            rs_part_evt_call0.Close()

        Catch ex As Exception
            ' On any error the event is neither queued nor written to history. Open recordsets are
            ' closed and only errors_log is called, with the padded partition if padding had
            ' already happened.
            Err.Clear()
            If rs_desh_est IsNot Nothing AndAlso rs_desh_est.State > 0 Then rs_desh_est.Close()
            If rs_desh_est_evt_call0 IsNot Nothing AndAlso rs_desh_est_evt_call0.State > 0 Then rs_desh_est_evt_call0.Close()
            If rs_desh_evt_call0 Is Nothing = False Then
                If rs_desh_evt_call0.State > 0 Then rs_desh_evt_call0.Close()
                rs_desh_evt_call0 = Nothing
            End If
            If rs_part_evt_call0 Is Nothing = False Then
                If rs_part_evt_call0.State > 0 Then rs_part_evt_call0.Close()
                rs_part_evt_call0 = Nothing
            End If
            If rs_cliente_evt_call0 Is Nothing = False Then
                If rs_cliente_evt_call0.State > 0 Then rs_cliente_evt_call0.Close()
                rs_cliente_evt_call0 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - event_call -  " & cuenta_evt_call0 & " num_part: " & num_part_evt_call0 & " codigo: " & codigo_evt_call0)
        End Try
    End Function
    ''' <summary>
    ''' Returns True only for an exact, case-sensitive match with one of seven four-letter codes.
    ''' Any other text, "" or Nothing, returns False.
    ''' </summary>
    Private Function val_cuenta_rpt(text_m4 As String) As Boolean
        Try
            If text_m4 = "ATNR" Then Return True
            If text_m4 = "APNR" Then Return True
            If text_m4 = "CINR" Then Return True
            If text_m4 = "TIEX" Then Return True
            If text_m4 = "CINB" Then Return True
            If text_m4 = "INOP" Then Return True
            If text_m4 = "CIOP" Then Return True

            Return False
        Catch ex As Exception
            Err.Clear()
            Return False
        End Try
    End Function

End Module
