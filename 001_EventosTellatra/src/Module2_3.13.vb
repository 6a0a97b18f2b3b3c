Imports System.Threading
Partial Module Module2_3

    ''' <summary>
    ''' Takes a positional array of at least 12 values. It upserts the autotest row keyed by
    ''' cuenta_mst and num_part, writes a history entry, calls elim_tmp, then hands the data to
    ''' verifica_group_sms_mail_notify on a new thread.
    ''' </summary>
    Friend Sub autotest_CID(ByVal array_test_m3() As Object)
        ' These reads sit outside the Try, so an array shorter than 12 elements throws to the
        ' caller before any database work.
        Dim cuenta_mst = array_test_m3(0)
        Dim num_part = array_test_m3(1)
        Dim codigo = array_test_m3(2)
        Dim td = array_test_m3(3)
        Dim eve_cod = array_test_m3(4)
        Dim eve_ini = array_test_m3(5)
        Dim eve_des = array_test_m3(6)
        Dim sector = array_test_m3(7)
        Dim particion = array_test_m3(8)
        Dim tipo_ev = array_test_m3(9)
        Dim origen = array_test_m3(10)
        Dim via = array_test_m3(11)

        Dim rs As New ADODB.Recordset
        ' A VB upper bound of 3 gives four slots; only the first three are filled, and they stay
        ' empty strings when copied into enviar.
        Dim email(3) As String
        email(0) = ""
        email(1) = ""
        email(2) = ""
        Try
            ' Appending "" turns Nothing into an empty string, and doubling quotes keeps a value
            ' such as O'Neil (becoming O''Neil) inside the SQL literal.
            Dim cuenta_sql As String = Replace(cuenta_mst & "", "'", "''")
            Dim num_part_sql As String = Replace(num_part & "", "'", "''")
            ' The recordset is only used to test whether a row exists, choosing between update and
            ' insert.
            rs.Open("select * from autotest where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rs.EOF Then
                Try
                    ' Resets temp1 to '0' and stores the current local time and date as text in
                    ' HH:mm:ss and dd/MM/yyyy form.
                    dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                Catch ex As Exception
                    ' An update failure is logged and swallowed, so history, timer cleanup and
                    ' notifications still run.
                    ERR.Clear()
                    eventlog_control.WriteEntry("error :Module2.3 - autotest_CID update" & ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - autotest_CID update - " & cuenta_mst & " - " & sector & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & eve_des)
                End Try

            Else
                Try
                    ' Creates the first row for this account and partition with the same field
                    ' values the update would set.
                    dbs.Execute("insert into autotest (temp1,hor_ini,fecha,cuenta_mst,num_part)values('0','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & cuenta_sql & "','" & num_part_sql & "')")
                Catch ex As Exception
                    ERR.Clear()
                    eventlog_control.WriteEntry("error :Module2.3 - autotest_CID update" & ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - autotest_CID insert - " & cuenta_mst & " - " & sector & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & eve_des)
                End Try

            End If

            ' Closed only on the success path; the outer Catch closes the recordset if an
            ' exception occurs before this line.
            rs.Close()

            Try
                ' Any idioma value other than exactly "English" produces the Spanish label.
                If idioma = "English" Then
                    hist_dat_id(cuenta_mst, num_part, codigo, eve_cod, eve_ini, eve_des, sector, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", origen, via, Nothing)
                Else
                    hist_dat_id(cuenta_mst, num_part, codigo, eve_cod, eve_ini, eve_des, sector, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", origen, via, Nothing)
                End If
            Catch ex As Exception
                ' A history failure is logged but does not stop the timer cleanup or notifications
                ' below.
                ERR.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.3 - AutoTest CID - Histdat - Cierre_CID")
            End Try


            elim_tmp(cuenta_mst, num_part, sector, particion, "ATNR", "", "")

            ' A bound of 14 gives 15 slots; slot 14 stays Nothing. The slot order is the
            ' positional contract read by verifica_group_sms_mail_notify.
            Dim enviar(14) As String
            enviar(0) = cuenta_mst
            enviar(1) = sector
            enviar(2) = particion
            enviar(3) = eve_cod
            enviar(4) = eve_ini
            enviar(5) = codigo
            enviar(6) = eve_des
            enviar(7) = num_part
            enviar(8) = td
            enviar(9) = ""
            enviar(10) = ""
            enviar(11) = email(0)
            enviar(12) = email(1)
            enviar(13) = email(2)
            ' The thread receives enviar as its start parameter, and this method returns without
            ' waiting for it.
            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(enviar)
        Catch ex As Exception
            ERR.Clear()
            ' A State above zero means the recordset is still open, so it is closed before being
            ' released.
            If Not rs Is Nothing Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            eventlog_control.WriteEntry("error :Module2.3 - autotest_CID " & ex.Message)
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - autotest_CID - " & cuenta_mst & " - " & sector & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & eve_des)

        End Try


    End Sub

End Module
