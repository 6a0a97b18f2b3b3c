' Handles incoming call-ID events for monitored accounts, against the shared ADODB connection dbs.
' event_call finds the account's station, pads the partition number, and then takes one of three
' routes. If the account is in deshabilitada, it starts cuenta_desh on its own thread. Otherwise
' it passes the event to temp_dat_id_m9, or writes it straight to history through hist_dat_id when
' the station is listed in deshabilita_est. cuenta_desh writes an account-disabled history entry
' and resets the account's autotest timer. The idioma setting picks English or Spanish text
' throughout, and val_cuenta_rpt checks a code against a fixed set.
Imports ADODB
Imports System.Net.Sockets
Imports System.Threading
Partial Module Module2_9

    ''' <summary>
    ''' Turns any value into text and doubles each single quote, so O'Neil becomes O''Neil and stays
    ''' inside the quoted SQL literal it is joined into. Every quoted lookup and update in this
    ''' module passes its values through here.
    ''' </summary>
    Private Function sql_txt_m9(ByVal valor As Object) As String
        Return Replace(Convert.ToString(valor), "'", "''")
    End Function

    ''' <summary>
    ''' Thread entry started by event_call for accounts listed in deshabilitada. It receives the
    ''' String array as Object() and reads each slot by position, so the order must match how
    ''' event_call fills it. Its two steps each have their own Try, so a failed partition lookup
    ''' still lets the autotest reset run.
    ''' </summary>
    Private Sub cuenta_desh(ByVal array_desh_m9() As Object)
        Dim cta_mst As Object = array_desh_m9(0)
        Dim num_part As Object = array_desh_m9(1)
        Dim cod_evt As Object = array_desh_m9(2)
        Dim tipo_dis As Object = array_desh_m9(3)
        Dim dis_est As Object = array_desh_m9(4)
        ' Slot 5 holds the caller's receptor value, and that is what goes into the twelfth field
        ' of the history rows below.
        Dim us_zn As Object = array_desh_m9(5)
        Dim linea As Object = array_desh_m9(6)
        Dim rs As New ADODB.Recordset
        Dim rs2 As New ADODB.Recordset
        Try
            Try
                ' Reads the partition row only to copy nom_cuenta and particion into the history
                ' entry. num_part arrives already zero-padded by event_call.
                rs.Open("select * from particiones where cuenta_mst = '" & sql_txt_m9(cta_mst) & "' and num_part = '" & sql_txt_m9(num_part) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If Not rs.EOF Then
                    If idioma = "English" Then
                        ' Event type "9" marks the disabled-account entry.
                        ' Now.ToUniversalTime.ToLocalTime lands back on local time, written
                        ' 24-hour as HH:mm:ss (e.g. 14:05:09) with the date day-first as
                        ' dd/MM/yyyy.
                        hist_dat_id(New String() {cta_mst, num_part, cod_evt, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", us_zn, linea, Nothing})
                    Else
                        hist_dat_id(New String() {cta_mst, num_part, cod_evt, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", us_zn, linea, Nothing})
                    End If
                Else
                    ' With no partition row, the two name fields get a not-found placeholder, so
                    ' the history entry is still written.
                    If idioma = "English" Then
                        hist_dat_id(New String() {cta_mst, num_part, cod_evt, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", "NO FOUND", "NO FOUND", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", us_zn, linea, Nothing})
                    Else
                        hist_dat_id(New String() {cta_mst, num_part, cod_evt, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", "NO ENCONTRADO", "NO ENCONTRADO", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", us_zn, linea, Nothing})
                    End If
                End If
                rs.Close()
                rs = Nothing
            Catch ex As Exception
                Err.Clear()
                ' Closes the recordset only if it was opened (State above 0). The error is logged
                ' and not rethrown, so execution continues to the autotest step.
                If rs IsNot Nothing AndAlso rs.State > 0 Then rs.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - particiones cuenta_desh -  " & cta_mst & " num_part: " & num_part & " codigo: " & cod_evt)
                eventlog_control.WriteEntry("Module2.9 - particiones cuenta_desh " & cod_evt)
            End Try
            Try
                rs2.Open("select * from autotest where cuenta_mst = '" & sql_txt_m9(cta_mst) & "' and num_part = '" & sql_txt_m9(num_part) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If rs2.EOF = False Then
                    ' Only a non-null sincronico whose text is exactly "False" triggers the reset.
                    ' A null value, any other text or a missing row leaves autotest untouched.
                    If IsDBNull(rs2.Fields("sincronico").Value) = False Then
                        If rs2.Fields("sincronico").Value.ToString = "False" Then
                            ' Sets temp1 back to '0' and restamps hor_ini and fecha with the
                            ' current local time, in the same formats as the history rows.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & sql_txt_m9(cta_mst) & "' and num_part = '" & sql_txt_m9(num_part) & "'")
                        End If
                    End If
                End If
                rs2.Close()
                rs2 = Nothing
            Catch ex As Exception
                Err.Clear()
                If rs2 IsNot Nothing AndAlso rs2.State > 0 Then rs2.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - autotest cuenta_desh -  " & cta_mst & " num_part: " & num_part & " codigo: " & cod_evt)
                eventlog_control.WriteEntry("Module2.9 - autotest cuenta_desh " & cod_evt)
            End Try
        Catch ex As Exception
            ' Reached only when something outside the two inner blocks fails. It releases
            ' whichever recordset is still open and logs to both the error log and the event log.
            Err.Clear()
            If Not rs Is Nothing Then
                If rs.State > 0 Then rs.Close()
                rs = Nothing
            End If
            If Not rs2 Is Nothing Then
                If rs2.State > 0 Then rs2.Close()
                rs2 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - cuenta_desh -  " & cta_mst & " num_part: " & num_part & " codigo: " & cod_evt)
            eventlog_control.WriteEntry("Module2.9 - cuenta_desh " & cod_evt)
        End Try
    End Sub

    ''' <summary>
    ''' Routes one call-ID event. num_part must parse as an integer; otherwise CInt throws, the
    ''' Catch logs it and nothing is recorded for the event.
    ''' </summary>
    Private Function event_call(ByVal cuenta_evt_call0 As String, ByVal num_part_evt_call0 As String, ByVal codigo_evt_call0 As String, ByVal us_zn_evt_call0 As String, ByVal canal_evt_call0 As String, ByVal receptor_evt_call0 As String, ByVal linea_evt_call0 As String) As Boolean
        Dim est_deshab As String
        Dim num_part_full As Integer
        Dim rs_cta As New ADODB.Recordset
        Dim rs_deshab As New ADODB.Recordset
        Dim rs_particion As New ADODB.Recordset
        Dim rs_est As ADODB.Recordset = Nothing
        Try


            ' Works out est_deshab. It takes cliente.estacion only when that value is non-null,
            ' non-empty and exists as a numero in estaciones; otherwise it is "0". For example,
            ' estacion 5 with an estaciones row 5 gives "5", while estacion 5 with no such row
            ' gives "0".
            rs_cta.Open("select cuenta,estacion from cliente where cuenta = '" & sql_txt_m9(cuenta_evt_call0) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If rs_cta.EOF = False Then
                If Not IsDBNull(rs_cta.Fields("estacion").Value) And rs_cta.Fields("estacion").Value.ToString <> "" Then
                    Dim rs_estaciones As New ADODB.Recordset
                    rs_estaciones.Open("select * from estaciones where numero = " & rs_cta.Fields("estacion").Value.ToString, dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    If rs_estaciones.EOF Then
                        est_deshab = "0"
                    Else
                        est_deshab = rs_cta.Fields("estacion").Value.ToString
                    End If
                    rs_estaciones.Close()
                Else
                    est_deshab = "0"
                End If
            Else
                est_deshab = "0"
            End If
            rs_cta.Close()

            ' Partition 0 is treated as partition 1 before padding, so both reach the same
            ' partition row.
            num_part_full = CInt(num_part_evt_call0)

            If num_part_full = 0 Then
                num_part_full = 1
            End If
            ' Zero-pads to three digits: 0 or 1 gives "001", 3 gives "003", 12
            ' gives "012". Partition lookups below must match this text.
            num_part_evt_call0 = Format(num_part_full, "000")

            ' An account listed in deshabilitada skips all further routing. The work moves to
            ' cuenta_desh on a new thread, and this method writes no temp or history row itself.
            rs_deshab.Open("select cuenta_mst from deshabilitada where cuenta_mst ='" & sql_txt_m9(cuenta_evt_call0) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If rs_deshab.EOF = False Then
                ' Slots 0 to 6 are filled in the order cuenta_desh unpacks them.
                Dim ARRAY_DESH_m9(7) As String
                ARRAY_DESH_m9(0) = cuenta_evt_call0
                ARRAY_DESH_m9(1) = num_part_evt_call0
                ARRAY_DESH_m9(2) = codigo_evt_call0
                ARRAY_DESH_m9(3) = us_zn_evt_call0
                ARRAY_DESH_m9(4) = canal_evt_call0
                ARRAY_DESH_m9(5) = receptor_evt_call0
                ARRAY_DESH_m9(6) = linea_evt_call0
                ' The module field thread_evento_m9 is overwritten on every such call, so it
                ' refers only to the most recent thread.
                thread_evento_m9 = New Thread(AddressOf cuenta_desh)
                thread_evento_m9.Start(ARRAY_DESH_m9)
                rs_deshab.Close()
            Else
                rs_deshab.Close()
                ' The partition is looked up by the padded text, e.g. "003" for an input of 3.
                rs_particion.Open("select cuenta_mst,nom_cuenta,num_part,particion from particiones where cuenta_mst ='" & sql_txt_m9(cuenta_evt_call0) & "' and num_part = '" & sql_txt_m9(num_part_evt_call0) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                ' With no partition row, the event uses type "3" and not-found names. The branch
                ' for a found partition uses type "8" and copies that partition's names.
                If rs_particion.EOF Then
                    rs_est = New ADODB.Recordset
                    ' A deshabilita_est row for the station sends the event straight to history as
                    ' dispatched by the system; no row sends it to temp_dat_id_m9 with channel,
                    ' station and receptor. When est_deshab is "0", the route depends on whether
                    ' deshabilita_est holds a row numbered '0'.
                    rs_est.Open("select * from deshabilita_est where numero = '" & sql_txt_m9(est_deshab) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    If rs_est.EOF Then
                        If idioma = "English" Then
                            ' The sixth field joins code and channel, e.g. code 130 on channel 2
                            ' gives "130 - (2)". The history entries carry "CALL ID - " plus the
                            ' code instead.
                            temp_dat_id_m9(New String() {cuenta_evt_call0, "NO FOUND", "NO FOUND", "DETECTION PHONE", "3", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, est_deshab, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                        Else
                            temp_dat_id_m9(New String() {cuenta_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", "DETECCION TELEFONICA", "3", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, est_deshab, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                        End If
                    Else
                        If idioma = "English" Then
                            hist_dat_id(New String() {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "3", "CALL ID - " & codigo_evt_call0, "NO FOUND", "NO FOUND", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing})
                        Else
                            hist_dat_id(New String() {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "3", "CALL ID - " & codigo_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing})
                        End If
                    End If
                    rs_est.Close()
                Else
                    ' Same station check as the not-found branch, but here the partition's own
                    ' names go into the record.
                    rs_est = New ADODB.Recordset
                    rs_est.Open("select * from deshabilita_est where numero = '" & sql_txt_m9(est_deshab) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    If rs_est.EOF Then
                        If idioma = "English" Then
                            temp_dat_id_m9(New String() {cuenta_evt_call0, rs_particion.Fields("nom_cuenta").Value.ToString, rs_particion.Fields("particion").Value.ToString, "DETECTION PHONE", "8", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, est_deshab, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                        Else
                            temp_dat_id_m9(New String() {cuenta_evt_call0, rs_particion.Fields("nom_cuenta").Value.ToString, rs_particion.Fields("particion").Value.ToString, "DETECCION TELEFONICA", "8", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, est_deshab, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                        End If
                    Else
                        If idioma = "English" Then
                            hist_dat_id(New String() {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "8", "CALL ID - " & codigo_evt_call0, rs_particion.Fields("nom_cuenta").Value.ToString, rs_particion.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing})
                        Else
                            hist_dat_id(New String() {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "8", "CALL ID - " & codigo_evt_call0, rs_particion.Fields("nom_cuenta").Value.ToString, rs_particion.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing})
                        End If
                    End If
                    rs_est.Close()
                End If
                rs_particion.Close()
            End If
        Catch ex As Exception
            ' Closes whichever recordsets were left open and logs the account, partition and code.
            ' The partition in the log may already be padded if the failure came after formatting.
            ' Unlike cuenta_desh, nothing is written to the event log here.
            Err.Clear()
            If rs_est IsNot Nothing AndAlso rs_est.State > 0 Then rs_est.Close()
            If Not rs_deshab Is Nothing Then
                If rs_deshab.State > 0 Then rs_deshab.Close()
                rs_deshab = Nothing
            End If
            If Not rs_particion Is Nothing Then
                If rs_particion.State > 0 Then rs_particion.Close()
                rs_particion = Nothing
            End If
            If Not rs_cta Is Nothing Then
                If rs_cta.State > 0 Then rs_cta.Close()
                rs_cta = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - event_call -  " & cuenta_evt_call0 & " num_part: " & num_part_evt_call0 & " codigo: " & codigo_evt_call0)
        End Try
    End Function

    ''' <summary>
    ''' Returns True only for an exact match with one of seven fixed four-letter codes. Anything
    ''' else returns False, including text with surrounding spaces and Nothing, which VB compares as
    ''' empty text.
    ''' </summary>
    Private Function val_cuenta_rpt(ByVal text_m9 As String) As Boolean
        Try


            If text_m9 = "ATNR" Then
                Return True
            ElseIf text_m9 = "APNR" Then
                Return True
            ElseIf text_m9 = "CINR" Then
                Return True
            ElseIf text_m9 = "TIEX" Then
                Return True
            ElseIf text_m9 = "CINB" Then
                Return True
            ElseIf text_m9 = "INOP" Then
                Return True
            ElseIf text_m9 = "CIOP" Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Err.Clear()
            Return False
        End Try
    End Function

End Module
