' Processes call-ID events for monitored accounts against the shared ADODB connection dbs.
' event_call works out the client's station, pads the partition number, and sends the event one of
' three ways: to a background thread running cuenta_desh when the account is listed in
' deshabilitada, to temp_dat_id_m6, or straight to hist_dat_id. cuenta_desh writes a
' disabled-account entry to history and then may update the partition's autotest row.
' val_cuenta_rpt is a standalone check against a fixed set of four-letter codes. Caught errors
' close any open recordsets and are reported through errors_log.
Imports System.Threading

Partial Module Module2_6

#Region "Impact_m6"

    ''' <summary>
    ''' Takes Object() so it can be a parameterized thread start. The slots follow the array built
    ''' in event_call: 0 is the account, 1 the padded partition, 2 the event code, 5 the receptor
    ''' and 6 the line; slots 3 and 4 are not read here.
    ''' </summary>
    Private Sub cuenta_desh(array_desh_m6 As Object())
        Dim cuenta As Object = array_desh_m6(0)
        Dim num_part As Object = array_desh_m6(1)
        Dim cod_evet As Object = array_desh_m6(2)
        Dim receptor As Object = array_desh_m6(5)
        Dim linea As Object = array_desh_m6(6)
        Dim rs_part_desh_m6 As New ADODB.Recordset
        Dim rs_autotest_m6 As New ADODB.Recordset
        Try
            Try
                ' Single quotes in the account and partition are doubled, so a value such as
                ' O'Neil stays inside the SQL string literal.
                rs_part_desh_m6.Open("select * from particiones where cuenta_mst = '" & Replace(CStr(cuenta), "'", "''") & "' and num_part = '" & Replace(CStr(num_part), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' With a matching partition row, the entry carries the real account name and
                ' partition name; without one, both slots get a not-found marker.
                If rs_part_desh_m6.EOF = False Then
                    If idioma = "English" Then
                        ' The two language branches build the same 14-slot array and differ only
                        ' in their text. Time and date are separate strings formatted as HH:mm:ss
                        ' and dd/MM/yyyy.
                        hist_dat_id(New String() {cuenta, num_part, cod_evet, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", rs_part_desh_m6.Fields("nom_cuenta").Value.ToString, rs_part_desh_m6.Fields("particion").Value.ToString, Format((Now).ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format((Now).ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", receptor, linea, Nothing})
                    Else
                        hist_dat_id(New String() {cuenta, num_part, cod_evet, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", rs_part_desh_m6.Fields("nom_cuenta").Value.ToString, rs_part_desh_m6.Fields("particion").Value.ToString, Format((Now).ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format((Now).ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", receptor, linea, Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        ' The not-found markers fill the name and partition slots, so the array
                        ' keeps the same length and positions as the found case.
                        hist_dat_id(New String() {cuenta, num_part, cod_evet, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", "NO FOUND", "NO FOUND", Format((Now).ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format((Now).ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", receptor, linea, Nothing})
                    Else
                        hist_dat_id(New String() {cuenta, num_part, cod_evet, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", "NO ENCONTRADO", "NO ENCONTRADO", Format((Now).ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format((Now).ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", receptor, linea, Nothing})
                    End If
                End If
                ' The recordset is closed and set to Nothing on success, so the outer handler's
                ' Nothing check skips it later.
                rs_part_desh_m6.Close()
                rs_part_desh_m6 = Nothing
            Catch ex As Exception
                Err.Clear()
                ' Close is only called while the recordset is open (State > 0), because closing a
                ' closed recordset would raise a new error inside the handler.
                If rs_part_desh_m6 IsNot Nothing AndAlso rs_part_desh_m6.State > 0 Then rs_part_desh_m6.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.6 - particiones cuenta_desh -  " & cuenta & " num_part: " & num_part & " codigo: " & cod_evet)
                eventlog_control.WriteEntry("Module2.6 - particiones cuenta_desh " & cod_evet)
            End Try
            ' This block has its own Try, so the autotest step still runs when the particiones
            ' lookup or the history write fails.
            Try

                rs_autotest_m6.Open("select * from autotest where cuenta_mst = '" & Replace(CStr(cuenta), "'", "''") & "' and num_part = '" & Replace(CStr(num_part), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_autotest_m6.EOF = False Then
                    ' A null sincronico leaves the row untouched. Only a value whose text is
                    ' exactly "False" triggers the update, which is how a Boolean field's value
                    ' converts to a string.
                    If Not IsDBNull(rs_autotest_m6.Fields("sincronico").Value) Then
                        If rs_autotest_m6.Fields("sincronico").Value.ToString = "False" Then
                            ' Sets temp1 to '0' and stamps hor_ini and fecha with the current time
                            ' and date as text, in the same HH:mm:ss and dd/MM/yyyy formats used
                            ' for history.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format((Now).ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format((Now).ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & Replace(CStr(cuenta), "'", "''") & "' and num_part = '" & Replace(CStr(num_part), "'", "''") & "'")
                        End If
                    End If
                End If
                rs_autotest_m6.Close()
                rs_autotest_m6 = Nothing
            Catch ex As Exception
                Err.Clear()
                If rs_autotest_m6 IsNot Nothing AndAlso rs_autotest_m6.State > 0 Then rs_autotest_m6.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.6 - autotest cuenta_desh -  " & cuenta & " num_part: " & num_part & " codigo: " & cod_evet)
                eventlog_control.WriteEntry("Module2.6 - autotest cuenta_desh " & cod_evet)
            End Try

        Catch ex As Exception
            ' Reached only for errors outside the two inner blocks. Each recordset is closed if
            ' still open and then released.
            Err.Clear()
            If Not rs_part_desh_m6 Is Nothing Then
                If rs_part_desh_m6.State > 0 Then
                    rs_part_desh_m6.Close()
                End If
                rs_part_desh_m6 = Nothing
            End If
            If Not rs_autotest_m6 Is Nothing Then
                If rs_autotest_m6.State > 0 Then
                    rs_autotest_m6.Close()
                End If
                rs_autotest_m6 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - cuenta_desh -  " & cuenta & " num_part: " & num_part & " codigo: " & cod_evet)
            eventlog_control.WriteEntry("Module2.6 - cuenta_desh " & cod_evet)
        End Try
    End Sub

#End Region

#Region "Call ID m6"

    ''' <summary>
    ''' Runs the database steps in order: station, partition padding, disabled-account check,
    ''' partition lookup, then routing by whether the station appears in deshabilita_est. Errors are
    ''' caught and logged rather than passed to the caller.
    ''' </summary>
    Private Function event_call(ByVal cuenta_evt_call0 As String, ByVal num_part_evt_call0 As String, ByVal codigo_evt_call0 As String, ByVal us_zn_evt_call0 As String, ByVal canal_evt_call0 As String, ByVal receptor_evt_call0 As String, ByVal linea_evt_call0 As String) As Boolean

        Dim rs_clientes_call As New ADODB.Recordset
        Dim rs_desh_call As New ADODB.Recordset
        Dim rs_part_call As New ADODB.Recordset
        Dim rs_estac As ADODB.Recordset = Nothing
        Dim num_part_call As Integer
        Dim estac_call As String

        Try

            rs_clientes_call.Open("select cuenta,estacion from cliente where cuenta = '" + Replace(cuenta_evt_call0, "'", "''") + "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_clientes_call.EOF = False Then
                ' A null or empty estacion skips the estaciones lookup and falls through to
                ' station "0".
                If Not IsDBNull(rs_clientes_call.Fields("estacion").Value) And rs_clientes_call.Fields("estacion").Value.ToString <> "" Then
                    Dim rs_estac_call = New ADODB.Recordset
                    ' The station number goes into the SQL unquoted, so estaciones.numero is
                    ' compared as a number here. Later it is compared as quoted text against
                    ' deshabilita_est.
                    rs_estac_call.Open("select * from estaciones where numero = " + rs_clientes_call.Fields("estacion").Value.ToString, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rs_estac_call.EOF Then
                        ' The client's station is kept only if estaciones has a matching row;
                        ' otherwise "0" is used, just as for a client with no station or no client
                        ' row at all.
                        estac_call = "0"
                    Else
                        estac_call = rs_clientes_call.Fields("estacion").Value.ToString
                    End If
                    rs_estac_call.Close()
                Else
                    estac_call = "0"
                End If
            Else
                estac_call = "0"
            End If
            rs_clientes_call.Close()

            ' CInt raises on non-numeric text, which sends control to the Catch. Partition 0 is
            ' treated as partition 1, so "0" and "1" both become "001" below.
            num_part_call = CInt(num_part_evt_call0)
            If num_part_call = 0 Then
                num_part_call = 1
            End If

            ' Zero-pads to three digits: partition 3 gives "003" and 12 gives
            ' "012". This padded string is what gets matched against particiones and passed on to
            ' every later call.
            num_part_evt_call0 = Format(num_part_call, "000")
            ' The disabled-account check runs before the partition lookup, so a disabled account
            ' never reaches temp_dat_id_m6 or the normal hist_dat_id entries below.
            rs_desh_call.Open("select cuenta_mst from deshabilitada where cuenta_mst ='" + Replace(cuenta_evt_call0, "'", "''") + "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_desh_call.EOF = False Then
                ' Slot order must match the indexes read in cuenta_desh; the trailing Nothing slot
                ' is not read there.
                Dim array_desh_m6() As String = {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, us_zn_evt_call0, canal_evt_call0, receptor_evt_call0, linea_evt_call0, Nothing}

                ' The module field is replaced on every disabled-account event, and event_call
                ' returns without waiting for the thread to finish.
                thread_evento_m6 = New Thread(AddressOf cuenta_desh)
                thread_evento_m6.Start(array_desh_m6)

                rs_desh_call.Close()
                ' rs_desh_call is closed before leaving, because the Exit Function skips the Close
                ' that follows the If.
                Exit Function
            End If
            rs_desh_call.Close()

            ' The partition needs no quote escaping: after Format it is digits only, for example
            ' "004" for 4.
            rs_part_call.Open("select cuenta_mst,nom_cuenta,num_part,particion from particiones where cuenta_mst ='" + Replace(cuenta_evt_call0, "'", "''") + "' and num_part = '" + num_part_evt_call0 + "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_part_call.EOF = True Then

                rs_estac = New ADODB.Recordset
                ' When the client has no valid station, this looks up numero '0', so whether a
                ' deshabilita_est row exists for "0" decides routing for those events.
                rs_estac.Open("select * from deshabilita_est where numero = '" + estac_call + "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_estac.EOF Then
                    If idioma = "English" Then
                        ' Unknown partition, station not in deshabilita_est: the event goes to
                        ' temp_dat_id_m6 with type "3" and not-found markers for name and
                        ' partition. The code slot also carries the channel, for example "E130 -
                        ' (2)".
                        temp_dat_id_m6(New String() {cuenta_evt_call0, "NO FOUND", "NO FOUND", "DETECTION PHONE", "3", codigo_evt_call0 + " - (" + canal_evt_call0 + ")", "CALL ID - " + codigo_evt_call0, num_part_evt_call0, estac_call, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    Else
                        temp_dat_id_m6(New String() {cuenta_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", "DETECCION TELEFONICA", "3", codigo_evt_call0 + " - (" + canal_evt_call0 + ")", "CALL ID - " + codigo_evt_call0, num_part_evt_call0, estac_call, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        ' Unknown partition, station present in deshabilita_est: the event goes
                        ' straight to hist_dat_id with the current time and date, plus the
                        ' automatic-dispatch text saying no procedure was selected.
                        hist_dat_id(New String() {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "3", "CALL ID - " + codigo_evt_call0, "NO FOUND", "NO FOUND", Format((Now).ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format((Now).ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing})
                    Else
                        hist_dat_id(New String() {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "3", "CALL ID - " + codigo_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", Format((Now).ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format((Now).ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing})
                    End If
                End If
                rs_estac.Close()
            Else

                ' The partition exists: the routing is the same as above, but with type "8" and
                ' the account and partition names from the particiones row.
                rs_estac = New ADODB.Recordset
                rs_estac.Open("select * from deshabilita_est where numero = '" + estac_call + "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_estac.EOF Then
                    If idioma = "English" Then
                        temp_dat_id_m6(New String() {cuenta_evt_call0, rs_part_call.Fields("nom_cuenta").Value.ToString, rs_part_call.Fields("particion").Value.ToString, "DETECTION PHONE", "8", codigo_evt_call0 + " - (" + canal_evt_call0 + ")", "CALL ID - " + codigo_evt_call0, num_part_evt_call0, estac_call, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    Else
                        temp_dat_id_m6(New String() {cuenta_evt_call0, rs_part_call.Fields("nom_cuenta").Value.ToString, rs_part_call.Fields("particion").Value.ToString, "DETECCION TELEFONICA", "8", codigo_evt_call0 + " - (" + canal_evt_call0 + ")", "CALL ID - " + codigo_evt_call0, num_part_evt_call0, estac_call, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id(New String() {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "8", "CALL ID - " + codigo_evt_call0, rs_part_call.Fields("nom_cuenta").Value.ToString, rs_part_call.Fields("particion").Value.ToString, Format((Now).ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format((Now).ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing})
                    Else
                        hist_dat_id(New String() {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "8", "CALL ID - " + codigo_evt_call0, rs_part_call.Fields("nom_cuenta").Value.ToString, rs_part_call.Fields("particion").Value.ToString, Format((Now).ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format((Now).ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing})
                    End If
                End If
                rs_estac.Close()

            End If
            ' rs_part_call stays open through both branches because they read nom_cuenta and
            ' particion from it.
            rs_part_call.Close()

        Catch ex As Exception
            Err.Clear()
            ' rs_estac is only created after the disabled-account check, so it can still be
            ' Nothing here; both conditions are checked.
            If rs_estac IsNot Nothing AndAlso rs_estac.State > 0 Then rs_estac.Close()
            If Not rs_desh_call Is Nothing Then
                If rs_desh_call.State > 0 Then
                    rs_desh_call.Close()
                End If
                rs_desh_call = Nothing
            End If
            If Not rs_part_call Is Nothing Then
                If rs_part_call.State > 0 Then
                    rs_part_call.Close()
                End If
                rs_part_call = Nothing
            End If
            If Not rs_clientes_call Is Nothing Then
                If rs_clientes_call.State > 0 Then
                    rs_clientes_call.Close()
                End If
                rs_clientes_call = Nothing
            End If
            ' Logs the partition as it was when the error happened: the raw argument if padding
            ' had not run yet, otherwise the three-digit form.
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - event_call -  " + cuenta_evt_call0 + " num_part: " + num_part_evt_call0 + " codigo: " + codigo_evt_call0)
        End Try
    End Function

#End Region

#Region "val_cuenta_rpt m6"

    ''' <summary>
    ''' Returns True only when text_m6 exactly equals one of seven four-letter codes. The comparison
    ''' is case-sensitive, so "atnr" gives False.
    ''' </summary>
    Private Function val_cuenta_rpt(ByVal text_m6 As String) As Boolean
        Try
            If text_m6 = "ATNR" Then Return True
            If text_m6 = "APNR" Then Return True
            If text_m6 = "CINR" Then Return True
            If text_m6 = "TIEX" Then Return True
            If text_m6 = "CINB" Then Return True
            If text_m6 = "INOP" Then Return True
            If text_m6 = "CIOP" Then Return True
            ' Any other text, including an empty string or Nothing (which the VB = operator treats
            ' as empty), ends here with False.
            Return False
        Catch ex As Exception
            Err.Clear()
            Return False
        End Try
    End Function

#End Region

End Module
