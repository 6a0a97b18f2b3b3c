Imports Eventos_Tellatra.Module1
Imports Eventos_Tellatra.Module2
Imports ADODB
Partial Module Module2_2
    ''' <summary>
    ''' Holds the worker thread that event_call starts for a disabled account. Each new
    ''' disabled-account event replaces it, so only the most recently started thread stays
    ''' referenced, and event_call never waits for that thread to finish.
    ''' </summary>
    Dim thread_evento_m2 As Threading.Thread
    ''' <summary>
    ''' Records a call event for a disabled account in history and restarts its self-test timer. It
    ''' runs on its own thread, started by event_call with an array laid out as account, partition,
    ''' code, user/zone, channel, receiver, line. The two inner Try blocks are independent, so a
    ''' failure while writing history still lets the self-test reset run, and the reverse also
    ''' holds.
    ''' </summary>
    Private Sub cuenta_desh(ByVal array_desh_m2 As Object())
        Dim cuenta_desh_m2 As Object = array_desh_m2(0)
        Dim num_part_desh_m2 As Object = array_desh_m2(1)
        Dim codigo_desh_m2 As Object = array_desh_m2(2)
        Dim us_zn_desh_m2 As Object = array_desh_m2(3)
        Dim canal_desh_m2 As Object = array_desh_m2(4)
        Dim receptor_desh_m2 As Object = array_desh_m2(5)
        Dim linea_desh_m2 As Object = array_desh_m2(6)
        ' Both recordsets are created before the Try so that the outer Catch can close whichever
        ' one is still open.
        Dim rs_part_desh_m2 As New Recordset
        Dim rs_evt_desh_m2 As New Recordset

        Try
            Try
                ' The partition row supplies the account and partition names for the history
                ' record. Values go through txt_sql_m2_2, so any embedded quotes are doubled
                ' inside the quoted literals.
                rs_part_desh_m2.Open("select * from particiones where cuenta_mst = '" & txt_sql_m2_2(cuenta_desh_m2) & "' and num_part = '" & txt_sql_m2_2(num_part_desh_m2) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                ' If the row is found, the history record carries the stored names. If it is not
                ' found, placeholder text in the configured language fills both name fields, so
                ' the event is still logged.
                If rs_part_desh_m2.EOF = False Then
                    If idioma = "English" Then
                        ' Time and date are taken separately from the local clock as HH:mm:ss and
                        ' dd/MM/yyyy strings. Converting to UTC and back yields local time again.
                        ' The fifth element "9" and the trailing Nothing are passed through
                        ' unchanged.
                        hist_dat_id({cuenta_desh_m2, num_part_desh_m2, codigo_desh_m2, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", rs_part_desh_m2.Fields("nom_cuenta").Value.ToString, rs_part_desh_m2.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", receptor_desh_m2, linea_desh_m2, Nothing})
                    Else
                        hist_dat_id({cuenta_desh_m2, num_part_desh_m2, codigo_desh_m2, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", rs_part_desh_m2.Fields("nom_cuenta").Value.ToString, rs_part_desh_m2.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", receptor_desh_m2, linea_desh_m2, Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id({cuenta_desh_m2, num_part_desh_m2, codigo_desh_m2, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", "NO FOUND", "NO FOUND", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", receptor_desh_m2, linea_desh_m2, Nothing})
                    Else
                        hist_dat_id({cuenta_desh_m2, num_part_desh_m2, codigo_desh_m2, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", "NO ENCONTRADO", "NO ENCONTRADO", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", receptor_desh_m2, linea_desh_m2, Nothing})
                    End If
                End If
                ' Setting the variable to Nothing after closing it lets the outer Catch skip it.
                rs_part_desh_m2.Close()
                rs_part_desh_m2 = Nothing
            Catch ex As Exception
                Err.Clear()
                If rs_part_desh_m2 IsNot Nothing AndAlso rs_part_desh_m2.State > 0 Then rs_part_desh_m2.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - particiones cuenta_desh -  " & cuenta_desh_m2 & " num_part: " & num_part_desh_m2 & " codigo: " & codigo_desh_m2)
                eventlog_control.WriteEntry("Module2.2 - particiones cuenta_desh " & codigo_desh_m2)
            End Try
            Try
                ' Looks up the self-test row for the same account and partition used above.
                rs_evt_desh_m2.Open("select * from autotest where cuenta_mst = '" & txt_sql_m2_2(cuenta_desh_m2) & "' and num_part = '" & txt_sql_m2_2(num_part_desh_m2) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs_evt_desh_m2.EOF = False Then
                    ' Only a non-null sincronico whose text is exactly "False" triggers the reset.
                    ' A null value, "True" or any other text leaves the row untouched.
                    If IsDBNull(rs_evt_desh_m2.Fields("sincronico").Value) = False Then
                        If rs_evt_desh_m2.Fields("sincronico").Value.ToString = "False" Then
                            ' Restarts the timer by setting temp1 back to '0' and stamping hor_ini
                            ' and fecha with the current local time. Every autotest row for this
                            ' account and partition is updated.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & txt_sql_m2_2(cuenta_desh_m2) & "' and num_part = '" & txt_sql_m2_2(num_part_desh_m2) & "'")
                        End If
                    End If
                End If
                rs_evt_desh_m2.Close()
                rs_evt_desh_m2 = Nothing
            Catch ex As Exception
                Err.Clear()
                If rs_evt_desh_m2 IsNot Nothing AndAlso rs_evt_desh_m2.State > 0 Then rs_evt_desh_m2.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - autotest cuenta_desh -  " & cuenta_desh_m2 & " num_part: " & num_part_desh_m2 & " codigo: " & codigo_desh_m2)
                eventlog_control.WriteEntry("Module2.2 - autotest cuenta_desh " & codigo_desh_m2)
            End Try
        Catch ex As Exception
            ' The outer handler closes any recordset whose State is above zero, meaning still
            ' open. It then logs to both errors_log and the service event log.
            Err.Clear()
            If Not rs_part_desh_m2 Is Nothing Then
                If rs_part_desh_m2.State > 0 Then
                    rs_part_desh_m2.Close()
                End If
                rs_part_desh_m2 = Nothing
            End If
            If Not rs_evt_desh_m2 Is Nothing Then
                If rs_evt_desh_m2.State > 0 Then
                    rs_evt_desh_m2.Close()
                End If
                rs_evt_desh_m2 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - cuenta_desh -  " & cuenta_desh_m2 & " num_part: " & num_part_desh_m2 & " codigo: " & codigo_desh_m2)
            eventlog_control.WriteEntry("Module2.2 - cuenta_desh " & codigo_desh_m2)
        End Try
    End Sub
    ''' <summary>
    ''' Handles a phone-detection call event. It resolves the account's station and normalises the
    ''' partition number, then hands disabled accounts to cuenta_desh on a separate thread. All
    ''' other events are either queued through temp_dat_id_m2 or written straight to history with
    ''' hist_dat_id, depending on whether the station appears in deshabilita_est.
    ''' </summary>
    Friend Function event_call(ByVal cuenta_evt_call0 As String, ByVal num_part_evt_call0 As String, ByVal codigo_evt_call0 As String, ByVal us_zn_evt_call0 As String, ByVal canal_evt_call0 As String, ByVal receptor_evt_call0 As String, ByVal linea_evt_call0 As String) As Boolean
        Dim estacion_evt_call_m2 As String
        Dim int_part_call_m2 As Integer
        Dim rs_cuenta_call_m2 As New Recordset
        Dim rs_evt_cuenta_call_m2 As New Recordset
        Dim rs_part_evt_call_m2 As New Recordset
        Dim rs_evt_deshabilita As Recordset = Nothing

        Try
            ' The station resolves to "0" when the account is missing, when its estacion is null
            ' or empty, or when no estaciones row has that number. Otherwise the account's own
            ' station text is kept.
            rs_cuenta_call_m2.Open("select cuenta,estacion from cliente where cuenta = '" & txt_sql_m2_2(cuenta_evt_call0) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If rs_cuenta_call_m2.EOF = False Then
                If IsDBNull(rs_cuenta_call_m2.Fields("estacion").Value) = False And rs_cuenta_call_m2.Fields("estacion").Value.ToString <> "" Then
                    Dim rs_estacion_call As New Recordset
                    ' CLng throws on non-numeric station text. That goes to the outer Catch, and
                    ' the event is logged as an error instead of being processed.
                    rs_estacion_call.Open("select * from estaciones where numero = " & CLng(rs_cuenta_call_m2.Fields("estacion").Value.ToString), dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    If rs_estacion_call.EOF = True Then
                        estacion_evt_call_m2 = "0"
                    Else
                        estacion_evt_call_m2 = rs_cuenta_call_m2.Fields("estacion").Value.ToString
                    End If
                    rs_estacion_call.Close()
                Else
                    estacion_evt_call_m2 = "0"
                End If
            Else
                estacion_evt_call_m2 = "0"
            End If
            rs_cuenta_call_m2.Close()
            ' Partition 0 is treated as partition 1, and then two zeros are prefixed, so "0"
            ' becomes "001" and "2" becomes "002". A non-numeric partition makes CInt throw into
            ' the outer Catch. Everything below, including the array given to the thread, uses
            ' this padded form.
            int_part_call_m2 = CInt(num_part_evt_call0)
            If int_part_call_m2 = 0 Then
                int_part_call_m2 = 1
            End If
            num_part_evt_call0 = Format(int_part_call_m2, "000")
            ' Any row in deshabilitada for the account diverts the event, whatever the partition.
            ' The event goes to cuenta_desh, and none of the queue or history paths below run.
            rs_evt_cuenta_call_m2.Open("select cuenta_mst from deshabilitada where cuenta_mst ='" & txt_sql_m2_2(cuenta_evt_call0) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If rs_evt_cuenta_call_m2.EOF = False Then
                ' The array has eight elements ending in Nothing, but cuenta_desh reads only the
                ' first seven. A String array is accepted where Object() is expected because of
                ' array covariance.
                Dim array_desh_m2 As String() = {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, us_zn_evt_call0, canal_evt_call0, receptor_evt_call0, linea_evt_call0, Nothing}
                thread_evento_m2 = New Threading.Thread(AddressOf cuenta_desh)
                thread_evento_m2.Start(array_desh_m2)
                rs_evt_cuenta_call_m2.Close()
                Exit Function
            End If
            rs_evt_cuenta_call_m2.Close()
            rs_part_evt_call_m2.Open("select cuenta_mst,nom_cuenta,num_part,particion from particiones where cuenta_mst ='" & txt_sql_m2_2(cuenta_evt_call0) & "' and num_part = '" & txt_sql_m2_2(num_part_evt_call0) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            ' Two choices are made here. Whether the partition is known sets the names and the
            ' type value ("3" without a partition, "8" with one). Whether the station is in
            ' deshabilita_est then sets queue versus direct history.
            If rs_part_evt_call_m2.EOF = True Then
                rs_evt_deshabilita = New Recordset
                ' When the station resolved to "0", this looks up numero '0'.
                rs_evt_deshabilita.Open("select * from deshabilita_est where numero = '" & txt_sql_m2_2(estacion_evt_call_m2) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                ' With no deshabilita_est row, the event is queued with placeholder names, the
                ' code plus channel in brackets, and a "CALL ID - " description.
                If rs_evt_deshabilita.EOF = True Then
                    If idioma = "English" Then
                        temp_dat_id_m2({cuenta_evt_call0, "NO FOUND", "NO FOUND", "DETECTION PHONE", "3", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estacion_evt_call_m2, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    Else
                        temp_dat_id_m2({cuenta_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", "DETECCION TELEFONICA", "3", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estacion_evt_call_m2, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    End If
                Else
                    ' When the station is listed in deshabilita_est, the event skips the queue and
                    ' goes straight to history, marked as automatically dispatched with no
                    ' procedure selected.
                    If idioma = "English" Then
                        hist_dat_id({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "3", "CALL ID - " & codigo_evt_call0, "NO FOUND", "NO FOUND", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing})
                    Else
                        hist_dat_id({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "3", "CALL ID - " & codigo_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing})
                    End If
                End If
                rs_evt_deshabilita.Close()
            Else
                rs_evt_deshabilita = New Recordset
                rs_evt_deshabilita.Open("select * from deshabilita_est where numero = '" & txt_sql_m2_2(estacion_evt_call_m2) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs_evt_deshabilita.EOF = True Then
                    If idioma = "English" Then
                        ' Partition names are read from the recordset opened above, which is
                        ' closed only after the chosen call returns.
                        temp_dat_id_m2({cuenta_evt_call0, rs_part_evt_call_m2.Fields("nom_cuenta").Value.ToString, rs_part_evt_call_m2.Fields("particion").Value.ToString, "DETECTION PHONE", "8", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estacion_evt_call_m2, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    Else
                        temp_dat_id_m2({cuenta_evt_call0, rs_part_evt_call_m2.Fields("nom_cuenta").Value.ToString, rs_part_evt_call_m2.Fields("particion").Value.ToString, "DETECCION TELEFONICA", "8", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estacion_evt_call_m2, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "8", "CALL ID - " & codigo_evt_call0, rs_part_evt_call_m2.Fields("nom_cuenta").Value.ToString, rs_part_evt_call_m2.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing})
                    Else
                        hist_dat_id({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "8", "CALL ID - " & codigo_evt_call0, rs_part_evt_call_m2.Fields("nom_cuenta").Value.ToString, rs_part_evt_call_m2.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing})
                    End If
                End If
                rs_evt_deshabilita.Close()
            End If
            rs_part_evt_call_m2.Close()
        Catch ex As Exception
            ' This handler closes any open recordsets and logs only to errors_log, unlike
            ' cuenta_desh, which also writes to the service event log. If the failure came after
            ' normalisation, the logged partition is the padded form.
            Err.Clear()
            If rs_evt_deshabilita IsNot Nothing AndAlso rs_evt_deshabilita.State > 0 Then rs_evt_deshabilita.Close()
            If Not rs_evt_cuenta_call_m2 Is Nothing Then
                If rs_evt_cuenta_call_m2.State > 0 Then
                    rs_evt_cuenta_call_m2.Close()
                End If
                rs_evt_cuenta_call_m2 = Nothing
            End If
            If Not rs_part_evt_call_m2 Is Nothing Then
                If rs_part_evt_call_m2.State > 0 Then
                    rs_part_evt_call_m2.Close()
                End If
                rs_part_evt_call_m2 = Nothing
            End If
            If Not rs_cuenta_call_m2 Is Nothing Then
                If rs_cuenta_call_m2.State > 0 Then
                    rs_cuenta_call_m2.Close()
                End If
                rs_cuenta_call_m2 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - event_call -  " & cuenta_evt_call0 & " num_part: " & num_part_evt_call0 & " codigo: " & codigo_evt_call0)
        End Try
    End Function
    ''' <summary>
    ''' Returns True only for seven exact, case-sensitive four-letter codes. Any other text,
    ''' including an empty string, gives False, and the Catch also turns any exception into False.
    ''' </summary>
    Private Function val_cuenta_rpt(ByVal text_m2 As String) As Boolean
        Try
            If text_m2 = "ATNR" Then
                Return True
            ElseIf text_m2 = "APNR" Then
                Return True
            ElseIf text_m2 = "CINR" Then
                Return True
            ElseIf text_m2 = "TIEX" Then
                Return True
            ElseIf text_m2 = "CINB" Then
                Return True
            ElseIf text_m2 = "INOP" Then
                Return True
            ElseIf text_m2 = "CIOP" Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Err.Clear()
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Doubles every single quote so the value can sit inside a quoted SQL literal, for example
    ''' O'Brien becomes O''Brien. CStr runs first, so numeric and other object values are accepted
    ''' too.
    ''' </summary>
    Private Function txt_sql_m2_2(ByVal valor_m2 As Object) As String
        Return Replace(CStr(valor_m2), "'", "''")
    End Function
End Module
