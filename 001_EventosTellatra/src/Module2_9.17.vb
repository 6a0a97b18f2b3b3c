Imports Eventos_Tellatra.Module1
Imports ADODB

Partial Module Module2_9
    ''' <summary>
    ''' Holds the worker thread for the most recent disabled-account event. Each new event replaces
    ''' this reference without waiting for the earlier thread, so several cuenta_desh runs can
    ''' overlap.
    ''' </summary>
    Private thread_evento_m9 As Threading.Thread
    ''' <summary>
    ''' Runs on its own thread, started by event_call. It expects the array built there: account,
    ''' padded partition, event code, user/zone, channel, receiver and line. Slots 3 and 4 are read
    ''' but never used. Slots 5 and 6 reach hist_dat_id in the positions held by tddp_cuenta and
    ''' inst_cuenta.
    ''' </summary>
    Private Sub cuenta_desh(ByVal array_desh_m9 As Object())
        Dim nombre_cuenta_m9, particion_cuenta_m9 As Object
        nombre_cuenta_m9 = array_desh_m9(0)
        particion_cuenta_m9 = array_desh_m9(1)
        Dim cod_evento_m9, cod_event_cp_desh As Object
        cod_evento_m9 = array_desh_m9(2)
        cod_event_cp_desh = array_desh_m9(3)
        Dim doc_identidad_cuenta, tddp_cuenta, inst_cuenta As Object
        doc_identidad_cuenta = array_desh_m9(4)
        tddp_cuenta = array_desh_m9(5)
        inst_cuenta = array_desh_m9(6)
        ' Both recordsets are created before the Try, so the outer Catch can close whichever one
        ' is still open.
        Dim rs_cuentadesh_m9, rs_partcuentadesh_m9 As New Recordset
        ' The two inner Try blocks are independent. If the partition lookup fails, the failure is
        ' logged and the periodic test reset still runs.
        Try
            Try
                ' Single quotes are doubled so that an account or partition containing an
                ' apostrophe stays inside the SQL literal.
                rs_cuentadesh_m9.Open("select * from particiones where cuenta_mst = '" & Replace(CStr(nombre_cuenta_m9), "'", "''") _
                    & "' and num_part = '" & Replace(CStr(particion_cuenta_m9), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' If the partition row exists, its account and partition names go into the history
                ' record. Otherwise a fixed not-found text fills both name slots.
                If rs_cuentadesh_m9.EOF = False Then
                    If idioma = "English" Then
                        ' Event class "9" is passed for disabled accounts. The current local time
                        ' and date are formatted separately, as "HH:mm:ss" and "dd/MM/yyyy".
                        hist_dat_id(nombre_cuenta_m9, particion_cuenta_m9, cod_evento_m9, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", rs_cuentadesh_m9.Fields("nom_cuenta").Value.ToString, rs_cuentadesh_m9.Fields("particion").Value.ToString, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System",
                            tddp_cuenta, inst_cuenta, Nothing)
                    Else
                        hist_dat_id(nombre_cuenta_m9, particion_cuenta_m9, cod_evento_m9, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", rs_cuentadesh_m9.Fields("nom_cuenta").Value.ToString, rs_cuentadesh_m9.Fields("particion").Value.ToString, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema",
                            tddp_cuenta, inst_cuenta, Nothing)
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id(nombre_cuenta_m9, particion_cuenta_m9, cod_evento_m9, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", "NO FOUND", "NO FOUND", Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", tddp_cuenta, inst_cuenta, Nothing)
                    Else
                        hist_dat_id(nombre_cuenta_m9, particion_cuenta_m9, cod_evento_m9, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", "NO ENCONTRADO", "NO ENCONTRADO", Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", tddp_cuenta, inst_cuenta, Nothing)
                    End If
                End If
                rs_cuentadesh_m9.Close()
                rs_cuentadesh_m9 = Nothing
            Catch ex As Exception
                Err.Clear()
                If rs_cuentadesh_m9 IsNot Nothing AndAlso rs_cuentadesh_m9.State > 0 Then rs_cuentadesh_m9.Close()
                ' The log text carries the account, partition and event code so the failure can be
                ' matched to its event. The Windows event log gets only the code.
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - particiones cuenta_desh -  " & nombre_cuenta_m9 & " num_part: " & particion_cuenta_m9 & " codigo: " & cod_evento_m9)
                eventlog_control.WriteEntry("Module2.9 - particiones cuenta_desh " & cod_evento_m9)
            End Try
            '''''''test periódico'''''''''
            Try
                ' Looks up the periodic test row for the same account and partition.
                rs_partcuentadesh_m9.Open("select * from autotest where cuenta_mst = '" & Replace(CStr(nombre_cuenta_m9), "'", "''") _
                  & "' and num_part = '" & Replace(CStr(particion_cuenta_m9), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_partcuentadesh_m9.EOF = False Then
                    ' The timer is reset only when sincronico is not null and renders as "False",
                    ' which is how a false boolean column prints through ToString. A null, a
                    ' "True" or a missing row leaves the timer untouched.
                    If Not IsDBNull(rs_partcuentadesh_m9.Fields("sincronico").Value) Then
                        If rs_partcuentadesh_m9.Fields("sincronico").Value.ToString = "False" Then
                            ' Restarts the test period. temp1 goes back to '0', and hor_ini and
                            ' fecha take the current local time and date in the same formats used
                            ' for history records.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & Replace(CStr(nombre_cuenta_m9), "'", "''") _
                    & "' and num_part = '" & Replace(CStr(particion_cuenta_m9), "'", "''") & "'")
                        End If
                    End If
                End If
                rs_partcuentadesh_m9.Close()
                rs_partcuentadesh_m9 = Nothing
            Catch ex As Exception
                Err.Clear()
                If rs_partcuentadesh_m9 IsNot Nothing AndAlso rs_partcuentadesh_m9.State > 0 Then rs_partcuentadesh_m9.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - autotest cuenta_desh -  " & nombre_cuenta_m9 & " num_part: " & particion_cuenta_m9 & " codigo: " & cod_evento_m9)
                eventlog_control.WriteEntry("Module2.9 - autotest cuenta_desh " & cod_evento_m9)
            End Try
        Catch ex As Exception
            ' Reached only for errors outside the inner blocks, such as reading the array. State
            ' greater than zero means the recordset is not closed, so Close is called only on an
            ' open one.
            Err.Clear()
            If rs_cuentadesh_m9 Is Nothing = False Then
                If rs_cuentadesh_m9.State > 0 Then
                    rs_cuentadesh_m9.Close()
                End If
                rs_cuentadesh_m9 = Nothing
            End If
            If rs_partcuentadesh_m9 Is Nothing = False Then
                If rs_partcuentadesh_m9.State > 0 Then
                    rs_partcuentadesh_m9.Close()
                End If
                rs_partcuentadesh_m9 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - cuenta_desh -  " & nombre_cuenta_m9 & " num_part: " & particion_cuenta_m9 & " codigo: " & cod_evento_m9)
            eventlog_control.WriteEntry("Module2.9 - cuenta_desh " & cod_evento_m9)
        End Try
    End Sub
    ''' <summary>
    ''' Handles one caller-ID event. It resolves the station and normalises the partition, then
    ''' takes one of three routes. Disabled accounts go to cuenta_desh on a separate thread. Other
    ''' events go to temp_dat_id_m9 or hist_dat_id, depending on whether the station is listed in
    ''' deshabilita_est. Any exception is logged and swallowed.
    ''' </summary>
    Friend Function event_call(ByVal cuenta_evt_call0 As String, ByVal num_part_evt_call0 As String, ByVal codigo_evt_call0 As String, ByVal us_zn_evt_call0 As String, ByVal canal_evt_call0 As String, ByVal receptor_evt_call0 As String, ByVal linea_evt_call0 As String) As Boolean
        Dim cuenta_est As String
        Dim num_part_i As Integer
        Dim rs_callid As New Recordset
        Dim rs_call_part As New Recordset
        Dim rs_call_deshab As New Recordset
        Dim rs_estcallid As ADODB.RecordsetClass = Nothing
        Dim rs_call_desha As ADODB.RecordsetClass = Nothing
        Try
            ' cuenta_est ends as the client's station number only when the client exists, has a
            ' non-empty estacion and that number exists in estaciones. Every other case yields
            ' "0".
            rs_callid.Open("select cuenta,estacion from cliente where cuenta = '" & Replace(cuenta_evt_call0, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_callid.EOF = False Then
                ' VB's And does not short-circuit, so ToString also runs on a DBNull value.
                ' DBNull.ToString returns an empty string, so this test does not throw.
                If Not IsDBNull(rs_callid.Fields("estacion").Value) And Not rs_callid.Fields("estacion").Value.ToString = "" Then
                    rs_estcallid = New ADODB.RecordsetClass
                    ' The station value is concatenated without quotes, so it is compared as a
                    ' number.
                    rs_estcallid.Open("select * from estaciones where numero = " & rs_callid.Fields("estacion").Value.ToString, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rs_estcallid.EOF Then
                        cuenta_est = "0"
                    Else
                        cuenta_est = rs_callid.Fields("estacion").Value.ToString
                    End If
                    rs_estcallid.Close()
                Else
                    cuenta_est = "0"
                End If
            Else
                cuenta_est = "0"
            End If
            rs_callid.Close()
            ' CInt throws on a non-numeric partition, which sends control to the Catch, so nothing
            ' is filed for that event. Partition 0 is treated as partition 1.
            num_part_i = CInt(num_part_evt_call0)
            If num_part_i = 0 Then
                num_part_i = 1
            End If
            ' Zero-pads to three digits. "3" becomes "003", "0" becomes "001" and
            ' "12" becomes "012". This text is what gets matched against particiones.num_part and
            ' passed on.
            num_part_evt_call0 = Format(num_part_i, "000")
            ' Disabled status is checked per account only, whatever the partition.
            rs_call_deshab.Open("select cuenta_mst from deshabilitada where cuenta_mst ='" & Replace(cuenta_evt_call0, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_call_deshab.EOF = False Then
                ' An upper bound of 7 gives eight slots. Index 7 is never filled and stays
                ' Nothing.
                Dim dat_temp_call(7) As String
                dat_temp_call(0) = cuenta_evt_call0
                dat_temp_call(1) = num_part_evt_call0
                dat_temp_call(2) = codigo_evt_call0
                dat_temp_call(3) = us_zn_evt_call0
                dat_temp_call(4) = canal_evt_call0
                dat_temp_call(5) = receptor_evt_call0
                dat_temp_call(6) = linea_evt_call0
                ' Runs cuenta_desh off this thread, so event_call returns without waiting for the
                ' history and autotest writes. The String array arrives through cuenta_desh's
                ' Object() parameter.
                thread_evento_m9 = New Threading.Thread(AddressOf cuenta_desh)
                thread_evento_m9.Start((dat_temp_call))
                rs_call_deshab.Close()
            Else
                rs_call_deshab.Close()
                ' This query uses the padded partition, so a stored num_part with different
                ' padding does not match and the not-found route is taken.
                rs_call_part.Open("select cuenta_mst,nom_cuenta,num_part,particion from particiones where cuenta_mst ='" & Replace(cuenta_evt_call0, "'", "''") & "' and num_part = '" & num_part_evt_call0 & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' An unknown partition is filed with event class "3" and not-found names. A known
                ' partition, further down, uses class "8" and the stored names.
                If rs_call_part.EOF Then
                    rs_call_desha = New ADODB.RecordsetClass
                    ' A station with no deshabilita_est row goes to temp_dat_id_m9, with the
                    ' channel appended to the code. A listed station goes to hist_dat_id with the
                    ' current time and an automatic-dispatch label instead. The fallback "0" is
                    ' looked up like any other station.
                    rs_call_desha.Open("select * from deshabilita_est" & _
                                        " where numero = '" & cuenta_est & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rs_call_desha.EOF Then
                        If idioma = "English" Then
                            ' Example: code "E130" on channel "2" gives the text "E130 - (2)" and
                            ' the description "CALL ID - E130".
                            Call temp_dat_id_m9(cuenta_evt_call0, "NO FOUND", "NO FOUND", "DETECTION PHONE", "3",
                            (codigo_evt_call0 & " - (" & canal_evt_call0 & ")"), "CALL ID - " & codigo_evt_call0,
                            num_part_evt_call0, cuenta_est, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing)
                        Else
                            Call temp_dat_id_m9(cuenta_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", "DETECCION TELEFONICA", "3",
                            (codigo_evt_call0 & " - (" & canal_evt_call0 & ")"), "CALL ID - " & codigo_evt_call0,
                           num_part_evt_call0, cuenta_est, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing)
                        End If
                    Else
                        If idioma = "English" Then
                            ' This call has no channel argument. Receiver and line follow the
                            ' dispatcher label.
                            Call hist_dat_id(cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0,
                                                           "DETECTION PHONE", "3", "CALL ID - " & codigo_evt_call0, "NO FOUND", "NO FOUND", Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing)
                        Else
                            Call hist_dat_id(cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0,
                                                           "DETECCION TELEFONICA", "3", "CALL ID - " & codigo_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing)
                        End If
                    End If
                    rs_call_desha.Close()
                Else
                    ' Repeats the station test from the unknown-partition branch, this time for a
                    ' found partition.
                    rs_estcallid = New ADODB.RecordsetClass
                    rs_estcallid.Open("select * from deshabilita_est" & _
                                     " where numero = '" & cuenta_est & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rs_estcallid.EOF Then
                        If idioma = "English" Then
                            ' The account and partition names come from the particiones row that
                            ' was found, so both stay readable while rs_call_part is still open.
                            Call temp_dat_id_m9(cuenta_evt_call0,
                            rs_call_part.Fields("nom_cuenta").Value.ToString, rs_call_part.Fields("particion").Value.ToString, "DETECTION PHONE", "8", (codigo_evt_call0 & " - (" & canal_evt_call0 & ")"), "CALL ID - " & codigo_evt_call0, num_part_evt_call0,
                            cuenta_est, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing)
                        Else
                            Call temp_dat_id_m9(cuenta_evt_call0,
                           rs_call_part.Fields("nom_cuenta").Value.ToString, rs_call_part.Fields("particion").Value.ToString, "DETECCION TELEFONICA", "8", (codigo_evt_call0 & " - (" & canal_evt_call0 & ")"), "CALL ID - " & codigo_evt_call0, num_part_evt_call0,
                           cuenta_est, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing)
                        End If
                    Else
                        If idioma = "English" Then
                            Call hist_dat_id(cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0,
                                                           "DETECTION PHONE", "8", "CALL ID - " & codigo_evt_call0, rs_call_part.Fields("nom_cuenta").Value.ToString, rs_call_part.Fields("particion").Value.ToString, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing)
                        Else
                            Call hist_dat_id(cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0,
                                                           "DETECCION TELEFONICA", "8", "CALL ID - " & codigo_evt_call0, rs_call_part.Fields("nom_cuenta").Value.ToString, rs_call_part.Fields("particion").Value.ToString, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing)
                        End If
                    End If
                    rs_estcallid.Close()
                End If
                rs_call_part.Close()
            End If
        Catch ex As Exception
            Err.Clear()
            If rs_estcallid IsNot Nothing AndAlso rs_estcallid.State > 0 Then rs_estcallid.Close()
            If rs_call_desha IsNot Nothing AndAlso rs_call_desha.State > 0 Then rs_call_desha.Close()
            ' Closes whichever of the three recordsets is still open, then logs the account,
            ' padded partition and code.
            If rs_call_deshab Is Nothing = False Then
                If rs_call_deshab.State > 0 Then
                    rs_call_deshab.Close()
                End If
                rs_call_deshab = Nothing
            End If
            If rs_call_part Is Nothing = False Then
                If rs_call_part.State > 0 Then
                    rs_call_part.Close()
                End If
                rs_call_part = Nothing
            End If
            If rs_callid Is Nothing = False Then
                If rs_callid.State > 0 Then
                    rs_callid.Close()
                End If
                rs_callid = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - event_call -  " & cuenta_evt_call0 & " num_part: " & num_part_evt_call0 & " codigo: " & codigo_evt_call0)
        End Try
    End Function
    ''' <summary>
    ''' Returns True only when the text exactly matches one of seven four-letter codes. The
    ''' comparison is case-sensitive, and any other value, including Nothing, gives False.
    ''' </summary>
    Private Function val_cuenta_rpt(ByVal text_m9 As String) As Boolean
        Try
            If text_m9 = "ATNR" Then
                Return True
            End If
            If text_m9 = "APNR" Then
                Return True
            End If
            If text_m9 = "CINR" Then
                Return True
            End If
            If text_m9 = "TIEX" Then
                Return True
            End If
            If text_m9 = "CINB" Then
                Return True
            End If
            If text_m9 = "INOP" Then
                Return True
            End If
            If text_m9 = "CIOP" Then
                Return True
            End If
            Return False
        Catch ex As Exception
            ' The string comparisons above do not throw, even when the text is Nothing, so this
            ' handler only turns an unexpected error into False.
            Err.Clear()
            Return False
        End Try
    End Function
End Module
