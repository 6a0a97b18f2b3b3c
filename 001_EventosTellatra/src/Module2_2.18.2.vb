' Processes one CALL ID event for an account and partition. event_call resolves the account's
' station and pads the partition number. It then either hands a disabled account to cuenta_desh on
' a new thread, or routes the event to temp_dat_id_m2 or hist_dat_id depending on whether the
' station is listed in deshabilita_est. cuenta_desh writes an account-disabled history entry and
' restamps the partition's autotest row when it is not synchronous. All SQL is built by string
' concatenation, with sql_texto escaping quoted values, and runs on the shared connection dbs;
' idioma picks English or Spanish text.
Imports ADODB
Imports System.Threading

Partial Module Module2_2
    ''' <summary>
    ''' Doubles every single quote so the value can sit inside a '...' SQL literal, e.g. O'Neil
    ''' becomes O''Neil; going through CStr lets numbers and other objects be passed as well.
    ''' </summary>
    Private Function sql_texto(ByVal valor As Object) As String
        Return Replace(CStr(valor), "'", "''")
    End Function
    ''' <summary>
    ''' Runs on the worker thread started by event_call, which packs account, padded partition,
    ''' code, us_zn, channel, receiver and line into slots 0 to 6 in that order; the Object()
    ''' parameter lets it take the thread's single start argument. Changing the packing order in
    ''' event_call without changing these reads would mix up the fields.
    ''' </summary>
    Private Sub cuenta_desh(ByVal array_desh_m2 As Object())
        Dim cuenta_dis_desh_m2 As Object = array_desh_m2(0)
        Dim num_part_dis_desh_m2 As Object = array_desh_m2(1)
        Dim codigo_dis_desh_m2 As Object = array_desh_m2(2)
        Dim us_zn_dis_desh_m2 As Object = array_desh_m2(3)
        Dim canal_evento_dis_desh_m2 As Object = array_desh_m2(4)
        Dim receptor_evento_dis_desh_m2 As Object = array_desh_m2(5)
        Dim linea_evento_dis_desh_m2 As Object = array_desh_m2(6)

        ' Both recordsets are created up front so the outer Catch can test and close whichever one
        ' was left open.
        Dim rs_part_dis_desh_m2 As Recordset
        rs_part_dis_desh_m2 = New Recordset
        Dim rs_autotest_dis_desh_m2 As Recordset
        rs_autotest_dis_desh_m2 = New Recordset

        ' Each section has its own Try block, so a failure while writing the history entry still
        ' lets the autotest step run.
        Try
            '//////////////////////    PARTICIONES
            Try
                ' The partition value arrives already padded by event_call, so the comparison uses
                ' the three-digit form, e.g. "005".
                rs_part_dis_desh_m2.Open("select * from particiones where cuenta_mst = '" & sql_texto(cuenta_dis_desh_m2) & "' and num_part = '" & sql_texto(num_part_dis_desh_m2) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                ' A matching partition supplies the account and partition names for the history
                ' row; otherwise not-found text fills those two slots, so a history entry is
                ' written either way.
                If rs_part_dis_desh_m2.EOF = False Then
                    If idioma = "English" Then
                        ' hist_dat_id receives a fixed slot order: account, partition, code,
                        ' description, the literal "9", description again, account name, partition
                        ' name, local time HH:mm:ss, date dd/MM/yyyy, dispatcher label, receiver,
                        ' line and a trailing Nothing; every branch must keep the same order.
                        hist_dat_id(New String() {cuenta_dis_desh_m2, num_part_dis_desh_m2, codigo_dis_desh_m2, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", rs_part_dis_desh_m2.Fields("nom_cuenta").Value.ToString, rs_part_dis_desh_m2.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", receptor_evento_dis_desh_m2, linea_evento_dis_desh_m2, Nothing})
                    Else
                        hist_dat_id(New String() {cuenta_dis_desh_m2, num_part_dis_desh_m2, codigo_dis_desh_m2, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", rs_part_dis_desh_m2.Fields("nom_cuenta").Value.ToString, rs_part_dis_desh_m2.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", receptor_evento_dis_desh_m2, linea_evento_dis_desh_m2, Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id(New String() {cuenta_dis_desh_m2, num_part_dis_desh_m2, codigo_dis_desh_m2, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", "NO FOUND", "NO FOUND", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", receptor_evento_dis_desh_m2, linea_evento_dis_desh_m2, Nothing})
                    Else
                        hist_dat_id(New String() {cuenta_dis_desh_m2, num_part_dis_desh_m2, codigo_dis_desh_m2, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", "NO ENCONTRADO", "NO ENCONTRADO", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", receptor_evento_dis_desh_m2, linea_evento_dis_desh_m2, Nothing})
                    End If
                End If
                rs_part_dis_desh_m2.Close()
                rs_part_dis_desh_m2 = Nothing
            Catch ex As Exception
                Err.Clear()
                ' Closes only when State is non-zero, since closing a recordset that never opened
                ' would raise a second error inside the handler.
                If rs_part_dis_desh_m2 IsNot Nothing AndAlso rs_part_dis_desh_m2.State > 0 Then rs_part_dis_desh_m2.Close()
                ' The log text carries account, partition and code, and the same failure is also
                ' reported through eventlog_control.
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - particiones cuenta_desh - " & " " & cuenta_dis_desh_m2 & " num_part: " & num_part_dis_desh_m2 & " codigo: " & codigo_dis_desh_m2)
                eventlog_control.WriteEntry("Module2.2 - particiones cuenta_desh " & codigo_dis_desh_m2)
            End Try
            '//////////////////////    AUTOTEST
            Try
                rs_autotest_dis_desh_m2.Open("select * from autotest where cuenta_mst = '" & sql_texto(cuenta_dis_desh_m2) & "' and num_part = '" & sql_texto(num_part_dis_desh_m2) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If rs_autotest_dis_desh_m2.EOF = False Then
                    ' The update runs only when sincronico is present and its text is exactly
                    ' "False"; a null, "True" or any other text leaves the autotest row untouched.
                    If IsDBNull(rs_autotest_dis_desh_m2.Fields("sincronico").Value) = False Then
                        If rs_autotest_dis_desh_m2.Fields("sincronico").Value.ToString = "False" Then
                            ' Sets temp1 to '0' and stamps hor_ini and fecha with the current
                            ' local time and date; the filter matches the query's, so every row
                            ' for that account and partition is updated, not only the one read.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & sql_texto(cuenta_dis_desh_m2) & "' and num_part = '" & sql_texto(num_part_dis_desh_m2) & "'")
                        End If
                    End If
                End If
                rs_autotest_dis_desh_m2.Close()
                rs_autotest_dis_desh_m2 = Nothing
            Catch ex As Exception
                Err.Clear()
                If rs_autotest_dis_desh_m2 IsNot Nothing AndAlso rs_autotest_dis_desh_m2.State > 0 Then rs_autotest_dis_desh_m2.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - autotest cuenta_desh - " & " " & cuenta_dis_desh_m2 & " num_part: " & num_part_dis_desh_m2 & " codigo: " & codigo_dis_desh_m2)
                eventlog_control.WriteEntry("Module2.2 - autotest cuenta_desh " & codigo_dis_desh_m2)
            End Try
        Catch ex As Exception
            Err.Clear()
            ' Reached only if something escapes the inner handlers, such as an error raised inside
            ' their own Catch blocks; it releases both recordsets and logs under a plain
            ' cuenta_desh label.
            If rs_part_dis_desh_m2 IsNot Nothing Then
                If rs_part_dis_desh_m2.State > 0 Then
                    rs_part_dis_desh_m2.Close()
                End If
                rs_part_dis_desh_m2 = Nothing
            End If
            If rs_autotest_dis_desh_m2 IsNot Nothing Then
                If rs_autotest_dis_desh_m2.State > 0 Then
                    rs_autotest_dis_desh_m2.Close()
                End If
                rs_autotest_dis_desh_m2 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - cuenta_desh - " & " " & cuenta_dis_desh_m2 & " num_part: " & num_part_dis_desh_m2 & " codigo: " & codigo_dis_desh_m2)
            eventlog_control.WriteEntry("Module2.2 - cuenta_desh " & codigo_dis_desh_m2)
        End Try
    End Sub
    ''' <summary>
    ''' The steps run in a fixed order: station lookup, partition padding, disabled-account check,
    ''' then partition lookup and routing. This order matters because the station number and the
    ''' padded partition feed the later queries. Nothing assigns the function result, so every path,
    ''' including Exit Function and the Catch, returns False.
    ''' </summary>
    Private Function event_call(ByVal cuenta_evt_call0 As String, ByVal num_part_evt_call0 As String, ByVal codigo_evt_call0 As String, ByVal us_zn_evt_call0 As String, ByVal canal_evt_call0 As String, ByVal receptor_evt_call0 As String, ByVal linea_evt_call0 As String) As Boolean
        Dim rs_estacion_evt_call0 As Recordset
        rs_estacion_evt_call0 = New Recordset
        Dim usuario_rec_evt_call0 As String
        Dim rs_call_evt_call0 As Recordset
        rs_call_evt_call0 = New Recordset
        Dim rs_part_evt_call0 As Recordset
        ' These start as Nothing because each is created on only one branch, and the Catch must
        ' tell whether it exists.
        Dim rs_mail_est_call As Recordset = Nothing
        Dim rs_mail_est_call3 As Recordset = Nothing
        rs_part_evt_call0 = New Recordset

        Try

            ' Sets usuario_rec_evt_call0 to the station number only when cliente has a non-empty
            ' estacion and that number exists in estaciones; every other outcome, including no
            ' cliente row, yields "0".
            rs_estacion_evt_call0.Open("select cuenta,estacion from cliente where cuenta = '" & sql_texto(cuenta_evt_call0) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If rs_estacion_evt_call0.EOF = False Then
                If IsDBNull(rs_estacion_evt_call0.Fields("estacion").Value) = False And rs_estacion_evt_call0.Fields("estacion").Value.ToString <> "" Then
                    Dim rs_estac_call As New Recordset
                    ' estacion is concatenated without quotes, so numero is compared as a number.
                    rs_estac_call.Open("select * from estaciones where numero = " & rs_estacion_evt_call0.Fields("estacion").Value.ToString, dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    If rs_estac_call.EOF = True Then
                        usuario_rec_evt_call0 = "0"
                    Else
                        ' Keeps the value from cliente; estaciones is only checked for existence.
                        usuario_rec_evt_call0 = rs_estacion_evt_call0.Fields("estacion").Value.ToString
                    End If
                    rs_estac_call.Close()
                Else
                    usuario_rec_evt_call0 = "0"
                End If
            Else
                usuario_rec_evt_call0 = "0"
            End If
            rs_estacion_evt_call0.Close()

            'VALIDO SI HAY QUE AJUSTAR LA PARTICION A DOS DIGITOS
            Dim vvv1 As Integer
            ' The string partition is converted to Integer implicitly, so a non-numeric value
            ' throws here and ends the call in the Catch before any routing.
            vvv1 = num_part_evt_call0
            If vvv1 = 0 Then
                vvv1 = 1
            End If
            ' The partition is zero-padded to three digits: "5" becomes "005", "0" becomes "001"
            ' and "12" becomes "012". Later lookups in particiones, and the thread in cuenta_desh,
            ' use this padded value.
            num_part_evt_call0 = vvv1.ToString("000")

            ' An account listed in deshabilitada skips the normal routing below entirely.
            rs_call_evt_call0.Open("select cuenta_mst from deshabilitada where cuenta_mst ='" & sql_texto(cuenta_evt_call0) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            If rs_call_evt_call0.EOF = False Then
                ' Dim (7) gives eight slots, 0 to 7; only 0 to 6 are filled, matching the reads at
                ' the top of cuenta_desh.
                Dim array_desh_m2(7) As String
                array_desh_m2(0) = cuenta_evt_call0
                array_desh_m2(1) = num_part_evt_call0
                array_desh_m2(2) = codigo_evt_call0
                array_desh_m2(3) = us_zn_evt_call0
                array_desh_m2(4) = canal_evt_call0
                array_desh_m2(5) = receptor_evt_call0
                array_desh_m2(6) = linea_evt_call0
                ' The thread goes into the shared thread_evento_m2, which is replaced on each
                ' disabled-account event and never joined. event_call therefore returns while
                ' cuenta_desh may still be writing its history and autotest rows.
                thread_evento_m2 = New Thread(AddressOf cuenta_desh)
                thread_evento_m2.Start(array_desh_m2)
                rs_call_evt_call0.Close()

                ' Exit Function skips the partition lookup; the recordset is closed first so it is
                ' not left open.
                Exit Function
            End If
            rs_call_evt_call0.Close()

            rs_part_evt_call0.Open("select cuenta_mst,nom_cuenta,num_part,particion from particiones where cuenta_mst ='" & sql_texto(cuenta_evt_call0) & "' and num_part = '" & sql_texto(num_part_evt_call0) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            ' Four outcomes follow. The partition is either missing (literal "3" with not-found
            ' names) or found ("8" with names from the row), and for each case the station is
            ' either absent from or present in deshabilita_est. An unlisted station sends the
            ' event to temp_dat_id_m2; a listed one writes it straight to history with a
            ' no-procedure automatic-dispatch label.
            If rs_part_evt_call0.EOF = True Then
                rs_mail_est_call3 = New Recordset
                ' When no station was resolved this looks up "0", so a deshabilita_est row with
                ' numero '0' would apply to every account without a station.
                rs_mail_est_call3.Open("select * from deshabilita_est where numero = '" & sql_texto(usuario_rec_evt_call0) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If rs_mail_est_call3.EOF = True Then
                    If idioma = "English" Then
                        ' temp_dat_id_m2 takes 15 slots in a different order from hist_dat_id:
                        ' account, account name, partition name, description, the literal, code
                        ' with channel in parentheses, CALL ID text, partition, station, two empty
                        ' strings, receiver, line, an empty string and Nothing. No time or date is
                        ' passed. Example: code 1234 on channel 2 gives "1234 - (2)".
                        temp_dat_id_m2(New String() {cuenta_evt_call0, "NO FOUND", "NO FOUND", "DETECTION PHONE", "3", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, usuario_rec_evt_call0, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    Else
                        temp_dat_id_m2(New String() {cuenta_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", "DETECCION TELEFONICA", "3", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, usuario_rec_evt_call0, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id(New String() {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "3", "CALL ID - " & codigo_evt_call0, "NO FOUND", "NO FOUND", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing})
                    Else
                        hist_dat_id(New String() {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "3", "CALL ID - " & codigo_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing})
                    End If
                End If
                rs_mail_est_call3.Close()
            Else
                rs_mail_est_call = New Recordset
                rs_mail_est_call.Open("select * from deshabilita_est where numero = '" & sql_texto(usuario_rec_evt_call0) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If rs_mail_est_call.EOF = True Then
                    If idioma = "English" Then
                        ' Same slot order as the not-found branch, but with the literal "8" and
                        ' names read from the particiones row.
                        temp_dat_id_m2(New String() {cuenta_evt_call0, rs_part_evt_call0.Fields("nom_cuenta").Value.ToString, rs_part_evt_call0.Fields("particion").Value.ToString, "DETECTION PHONE", "8", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, usuario_rec_evt_call0, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    Else
                        temp_dat_id_m2(New String() {cuenta_evt_call0, rs_part_evt_call0.Fields("nom_cuenta").Value.ToString, rs_part_evt_call0.Fields("particion").Value.ToString, "DETECCION TELEFONICA", "8", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, usuario_rec_evt_call0, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        ' Same hist_dat_id slot order as in cuenta_desh, with the no-procedure
                        ' label in the dispatcher slot.
                        hist_dat_id(New String() {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "8", "CALL ID - " & codigo_evt_call0, rs_part_evt_call0.Fields("nom_cuenta").Value.ToString, rs_part_evt_call0.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing})
                    Else
                        hist_dat_id(New String() {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "8", "CALL ID - " & codigo_evt_call0, rs_part_evt_call0.Fields("nom_cuenta").Value.ToString, rs_part_evt_call0.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing})
                    End If
                End If
                rs_mail_est_call.Close()
            End If
            rs_part_evt_call0.Close()
        Catch ex As Exception
            Err.Clear()
            ' Every recordset that may be open is closed before logging; num_part appears in the
            ' log in whatever form it had when the failure happened, raw or padded.
            If rs_mail_est_call IsNot Nothing AndAlso rs_mail_est_call.State > 0 Then rs_mail_est_call.Close()
            If rs_mail_est_call3 IsNot Nothing AndAlso rs_mail_est_call3.State > 0 Then rs_mail_est_call3.Close()
            If rs_call_evt_call0 IsNot Nothing Then
                If rs_call_evt_call0.State > 0 Then
                    rs_call_evt_call0.Close()
                End If
                rs_call_evt_call0 = Nothing
            End If
            If rs_part_evt_call0 IsNot Nothing Then
                If rs_part_evt_call0.State > 0 Then
                    rs_part_evt_call0.Close()
                End If
                rs_part_evt_call0 = Nothing
            End If
            If rs_estacion_evt_call0 IsNot Nothing Then
                If rs_estacion_evt_call0.State > 0 Then
                    rs_estacion_evt_call0.Close()
                End If
                rs_estacion_evt_call0 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - event_call - " & " " & cuenta_evt_call0 & " num_part: " & num_part_evt_call0 & " codigo: " & codigo_evt_call0)
        End Try
    End Function

    ''' <summary>
    ''' Returns True only for the seven exact, case-sensitive codes checked below: "ATNR" gives
    ''' True, while "atnr", "ATNR " or Nothing give False.
    ''' </summary>
    Private Function val_cuenta_rpt(ByVal text_m2 As String) As Boolean

        Try
            If text_m2 = "ATNR" Then
                Return True
            End If
            If text_m2 = "APNR" Then
                Return True
            End If
            If text_m2 = "CINR" Then
                Return True
            End If
            If text_m2 = "TIEX" Then
                Return True
            End If
            If text_m2 = "CINB" Then
                Return True
            End If
            If text_m2 = "INOP" Then
                Return True
            End If
            If text_m2 = "CIOP" Then
                Return True
            End If
            ' Any other text, including an empty string, falls through to False.
            Return False
        Catch ex As Exception
            Err.Clear()
            Return False
        End Try
    End Function
End Module
