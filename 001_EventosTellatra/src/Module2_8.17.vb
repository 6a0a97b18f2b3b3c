Imports ADODB
Partial Module Module2_8
    ''' <summary>
    ''' Module-level and shared by every call of event_call. It is overwritten each time a disabled
    ''' account starts a worker, so it only ever refers to the most recently started cuenta_desh
    ''' thread.
    ''' </summary>
    Private thread_evento_m8 As Threading.Thread


    ''' <summary>
    ''' Runs on its own thread for an account listed in deshabilitada. Its single argument is the
    ''' array built in event_call: account, padded partition, code, user/zone, channel, receiver and
    ''' line, in that order. Element 7 is never read. The partition step and the autotest step each
    ''' have their own Try, so a failure in the first is logged and the autotest reset is still
    ''' attempted.
    ''' </summary>
    Private Sub cuenta_desh(array_desh_m8() As Object)
        Dim cuenta_desh_m8 As Object = array_desh_m8(0)
        Dim num_part_desh As Object = array_desh_m8(1)
        Dim codigo_desh As Object = array_desh_m8(2)
        Dim grupo_us_zn As Object = array_desh_m8(3) 'Not Used
        Dim canal_desh As Object = array_desh_m8(4) 'Not Used
        Dim receptor_desh As Object = array_desh_m8(5)
        Dim linea_desh As Object = array_desh_m8(6)
        Dim rs_part_desh As New Recordset
        Dim rs_test_desh As New Recordset
        Try
            Try
                ' The partition number used here is already padded by event_call (for example
                ' "002"), so it must match the stored num_part text exactly.
                rs_part_desh.Open(comando_param_m8("select * from particiones where cuenta_mst = ? and num_part = ?", cuenta_desh_m8, num_part_desh), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                ' When a partition row exists, its account and partition names go into the history
                ' record. When none exists, the branch below writes NOT FOUND placeholders
                ' instead, so the event is recorded either way.
                If rs_part_desh.EOF = False Then
                    If idioma = "English" Then
                        ' The time and the date are formatted in separate calls to Now, so a call
                        ' made exactly at midnight could pair a time with the following date.
                        hist_dat_id_m8({cuenta_desh_m8, num_part_desh, codigo_desh, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", rs_part_desh.Fields("nom_cuenta").Value.ToString, rs_part_desh.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", receptor_desh, linea_desh, Nothing})
                    Else
                        hist_dat_id_m8({cuenta_desh_m8, num_part_desh, codigo_desh, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", rs_part_desh.Fields("nom_cuenta").Value.ToString, rs_part_desh.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", receptor_desh, linea_desh, Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id_m8({cuenta_desh_m8, num_part_desh, codigo_desh, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", "NO FOUND", "NO FOUND", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", receptor_desh, linea_desh, Nothing})
                    Else
                        hist_dat_id_m8({cuenta_desh_m8, num_part_desh, codigo_desh, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", "NO ENCONTRADO", "NO ENCONTRADO", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", receptor_desh, linea_desh, Nothing})
                    End If

                End If
                rs_part_desh.Close()
                rs_part_desh = Nothing
            Catch ex As Exception
                ' Clears the legacy VB Err object, then logs the context so the autotest step
                ' below still runs for this account.
                Err.Clear()
                If rs_part_desh IsNot Nothing AndAlso rs_part_desh.State > 0 Then rs_part_desh.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.8 - particiones cuenta_desh -  " & cuenta_desh_m8 & " num_part: " & num_part_desh & " codigo: " & codigo_desh)
                eventlog_control.WriteEntry("Module2.8 - particiones cuenta_desh " & codigo_desh)
            End Try

            Try
                ' Reads the account's autotest row to decide whether its timer should be
                ' restarted.
                rs_test_desh.Open(comando_param_m8("select * from autotest where cuenta_mst = ? and num_part = ?", cuenta_desh_m8, num_part_desh), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If rs_test_desh.EOF = False Then
                    ' A DBNull sincronico skips the reset. A Boolean column comes back from ADO as
                    ' "True" or "False" text, so only an explicit False value resets the timer.
                    If IsDBNull(rs_test_desh.Fields("sincronico").Value) = False Then
                        If (rs_test_desh.Fields("sincronico").Value.ToString) = "False" Then
                            ' Restarts the timer by setting temp1 to '0' and hor_ini and fecha to
                            ' the current time and date. The time and date are embedded as
                            ' literals; only the account and partition are bound as parameters.
                            comando_param_m8("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = ? and num_part = ?", cuenta_desh_m8, num_part_desh).Execute()
                        End If
                    End If
                End If
                rs_test_desh.Close()
                rs_test_desh = Nothing
            Catch ex As Exception
                Err.Clear()
                If rs_test_desh IsNot Nothing AndAlso rs_test_desh.State > 0 Then rs_test_desh.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.8 - autotest cuenta_desh -  " & cuenta_desh_m8 & " num_part: " & num_part_desh & " codigo: " & codigo_desh)
                eventlog_control.WriteEntry("Module2.8 - autotest cuenta_desh " & codigo_desh)
            End Try

        Catch ex As Exception
            Err.Clear()
            ' A State greater than zero means the recordset is still open. Closing it here
            ' releases the cursor when an exception escaped before the normal Close.
            If rs_part_desh Is Nothing = False Then
                If rs_part_desh.State > 0 Then
                    rs_part_desh.Close()
                End If
                rs_part_desh = Nothing
            End If
            If rs_test_desh Is Nothing = False Then
                If rs_test_desh.State > 0 Then
                    rs_test_desh.Close()
                End If
                rs_test_desh = Nothing
            End If

            errors_log(ex.Message, "Servicio Eventos - Module2.8 - cuenta_desh -  " & cuenta_desh_m8 & " num_part: " & num_part_desh & " codigo: " & codigo_desh)
            eventlog_control.WriteEntry("Module2.8 - cuenta_desh " & codigo_desh)
        End Try
    End Sub

    ''' <summary>
    ''' Works out a station for the account, normalises the partition number, and hands disabled
    ''' accounts to cuenta_desh on a new thread. Otherwise it picks between queuing the call through
    ''' temp_dat_id_m8 and filing it through hist_dat_id_m8, depending on whether the station is
    ''' listed in deshabilita_est.
    ''' </summary>
    Friend Function event_call(ByVal cuenta_evt_call0 As String, ByVal num_part_evt_call0 As String, ByVal codigo_evt_call0 As String, ByVal us_zn_evt_call0 As String, ByVal canal_evt_call0 As String, ByVal receptor_evt_call0 As String, ByVal linea_evt_call0 As String) As Boolean
        Dim estacion_evt_call As String
        Dim num_part_int_evt_call As Integer
        Dim rs_evt_call As New Recordset
        Dim rs_dis_call As New Recordset
        Dim rs_prt_call As New Recordset
        Dim rs_dis_stn As RecordsetClass = Nothing

        Try

            rs_evt_call.Open(comando_param_m8("select cuenta,estacion from cliente where cuenta = ?", cuenta_evt_call0), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If rs_evt_call.EOF = False Then
                ' The non-short-circuit And evaluates both sides. This is harmless here because
                ' DBNull converts to an empty string with ToString.
                If IsDBNull(rs_evt_call.Fields("estacion").Value) = False And rs_evt_call.Fields("estacion").Value.ToString <> "" Then
                    Dim rs_stn_call As New RecordsetClass
                    ' The client's station number is kept only if estaciones actually contains it.
                    ' A missing client, an empty station or an unknown station all fall back to
                    ' "0".
                    rs_stn_call.Open(comando_param_m8("select * from estaciones where numero = ?", rs_evt_call.Fields("estacion").Value.ToString), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    If rs_stn_call.EOF = True Then
                        estacion_evt_call = "0"
                    Else
                        estacion_evt_call = rs_evt_call.Fields("estacion").Value.ToString
                    End If
                    rs_stn_call.Close()
                Else
                    estacion_evt_call = "0"
                End If
            Else
                estacion_evt_call = "0"
            End If
            rs_evt_call.Close()

            ' The string partition converts implicitly to an integer. Non-numeric text throws and
            ' lands in the Catch below. For example, "02" becomes 2.
            num_part_int_evt_call = num_part_evt_call0

            ' Partition 0 is treated as partition 1, so an input of "0" ends up as "001".
            If num_part_int_evt_call = 0 Then
                num_part_int_evt_call = 1
            End If
            ' Zero-pads the integer to three digits. "2" gives "002" and "12" gives "012",
            ' the form particiones stores.
            num_part_evt_call0 = Format(num_part_int_evt_call, "000")

            rs_dis_call.Open(comando_param_m8("select cuenta_mst from deshabilitada where cuenta_mst = ?", cuenta_evt_call0), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If rs_dis_call.EOF = False Then
                ' The array order must match the indexes read in cuenta_desh. The trailing Nothing
                ' fills a slot that cuenta_desh never reads.
                Dim cuen_desh() As String = {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, us_zn_evt_call0, canal_evt_call0, receptor_evt_call0, linea_evt_call0, Nothing}
                thread_evento_m8 = New Threading.Thread(AddressOf cuenta_desh)
                ' Start returns at once, so the disabled-account record and the autotest reset
                ' complete asynchronously after this function has exited.
                thread_evento_m8.Start(cuen_desh)
                rs_dis_call.Close()

                ' Leaves before the partition lookup, so disabled accounts never reach the queue
                ' or history branches below.
                Exit Function
            Else
                rs_dis_call.Close()
            End If

            rs_prt_call.Open(comando_param_m8("select cuenta_mst,nom_cuenta,num_part,particion from particiones where cuenta_mst = ? and num_part = ?", cuenta_evt_call0, num_part_evt_call0), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            ' Without a matching partition the event is sent with NOT FOUND names and type "3".
            ' With one, the names come from the partition row and the type is "8".
            If rs_prt_call.EOF = True Then
                rs_dis_stn = New RecordsetClass
                ' A station listed in deshabilita_est has its events filed straight into history
                ' with an automatic-dispatch note instead of being queued. Station "0" is looked
                ' up here like any other number.
                rs_dis_stn.Open(comando_param_m8("select * from deshabilita_est where numero = ?", estacion_evt_call), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If rs_dis_stn.EOF = True Then
                    If idioma = "English" Then
                        ' Channel and receiver details go into the description, and the padded
                        ' partition number and the station travel with the queued event.
                        temp_dat_id_m8({cuenta_evt_call0, "NO FOUND", "NO FOUND", "DETECTION PHONE", "3", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estacion_evt_call, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    Else
                        temp_dat_id_m8({cuenta_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", "DETECCION TELEFONICA", "3", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estacion_evt_call, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id_m8({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "3", "CALL ID - " & codigo_evt_call0, "NO FOUND", "NO FOUND", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing})
                    Else
                        hist_dat_id_m8({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "3", "CALL ID - " & codigo_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing})
                    End If

                End If
                rs_dis_stn.Close()
            Else
                rs_dis_stn = New RecordsetClass
                ' The same station check as above, repeated for the branch where the partition was
                ' found.
                rs_dis_stn.Open(comando_param_m8("select * from deshabilita_est where numero = ?", estacion_evt_call), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If rs_dis_stn.EOF = True Then

                    If idioma = "English" Then
                        ' nom_cuenta and particion are read before rs_prt_call is closed at the
                        ' end of the Try.
                        temp_dat_id_m8({cuenta_evt_call0, rs_prt_call.Fields("nom_cuenta").Value.ToString, rs_prt_call.Fields("particion").Value.ToString, "DETECTION PHONE", "8", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estacion_evt_call, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    Else
                        temp_dat_id_m8({cuenta_evt_call0, rs_prt_call.Fields("nom_cuenta").Value.ToString, rs_prt_call.Fields("particion").Value.ToString, "DETECCION TELEFONICA", "8", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estacion_evt_call, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id_m8({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "8", "CALL ID - " & codigo_evt_call0, rs_prt_call.Fields("nom_cuenta").Value.ToString, rs_prt_call.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing})
                    Else
                        hist_dat_id_m8({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "8", "CALL ID - " & codigo_evt_call0, rs_prt_call.Fields("nom_cuenta").Value.ToString, rs_prt_call.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing})
                    End If
                End If
                rs_dis_stn.Close()
            End If
            rs_prt_call.Close()
        Catch ex As Exception
            Err.Clear()
            If rs_dis_stn IsNot Nothing AndAlso rs_dis_stn.State > 0 Then rs_dis_stn.Close()
            ' Each recordset is closed only if it is still open. The Catch logs the error, and no
            ' value is assigned to the function's result on any path.
            If rs_dis_call Is Nothing = False Then
                If rs_dis_call.State > 0 Then
                    rs_dis_call.Close()
                End If
                rs_dis_call = Nothing
            End If
            If rs_prt_call Is Nothing = False Then
                If rs_prt_call.State > 0 Then
                    rs_prt_call.Close()
                End If
                rs_prt_call = Nothing
            End If
            If rs_evt_call Is Nothing = False Then
                If rs_evt_call.State > 0 Then
                    rs_evt_call.Close()
                End If
                rs_evt_call = Nothing
            End If

            errors_log(ex.Message, "Servicio Eventos - Module2.8 - event_call -  " & cuenta_evt_call0 & " num_part: " & num_part_evt_call0 & " codigo: " & codigo_evt_call0)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Returns True only for one of seven exact, case-sensitive four-letter codes. Any other text,
    ''' including an empty string or Nothing, returns False.
    ''' </summary>
    Private Function val_cuenta_rpt(ByVal text_m8 As String) As Boolean
        Try

            If text_m8 = "ATNR" Then
                Return True
            End If
            If text_m8 = "APNR" Then
                Return True
            End If
            If text_m8 = "CINR" Then
                Return True
            End If
            If text_m8 = "TIEX" Then
                Return True
            End If
            If text_m8 = "CINB" Then
                Return True
            End If
            If text_m8 = "INOP" Then
                Return True
            End If
            If text_m8 = "CIOP" Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Err.Clear()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds an ADO Command on the shared connection dbs. The values bind positionally to the ?
    ''' markers in the order they are passed.
    ''' </summary>
    Private Function comando_param_m8(ByVal sql_m8 As String, ByVal ParamArray valores_m8() As Object) As Command
        Dim cmd_m8 As New Command
        cmd_m8.ActiveConnection = dbs
        cmd_m8.CommandText = sql_m8
        For Each valor_m8 As Object In valores_m8
            ' Appending an empty string turns a Nothing value into an empty string, so every
            ' parameter is sent as text.
            Dim texto_m8 As String = CStr(valor_m8) & ""
            ' The size is the text length, but never less than 1, so an empty value still gets a
            ' positive size. For example, "1234" and "001" give sizes of 4 and 3.
            cmd_m8.Parameters.Append(cmd_m8.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(texto_m8.Length, 1), texto_m8))
        Next
        Return cmd_m8
    End Function
End Module
