Imports ADODB
Imports System.Threading
Partial Module Module2_5
    
    ''' <summary>
    ''' Handles an automatic test signal. It saves the test time for the account and partition,
    ''' writes a history entry, clears the pending "ATNR" timers, and hands the notification work to
    ''' a background thread. array_test_m5 is read by position, indexes 0 to 11; index 3 is the
    ''' alternate phone and 8 is the partition text.
    ''' </summary>
    Friend Sub autotest_CID(ByVal array_test_m5() As Object)
        Dim cuenta As Object, num_part As Object, codigo As Object, descrip As Object, tipo As Object, cliente As Object, telf_alt As Object, part As Object, zona As Object, contacto As Object, observaciones As Object, nombre_master As Object
        cuenta = array_test_m5(0)
        num_part = array_test_m5(1)
        codigo = array_test_m5(2)
        telf_alt = array_test_m5(3)
        tipo = array_test_m5(4)
        cliente = array_test_m5(5)
        descrip = array_test_m5(6)
        zona = array_test_m5(7)
        part = array_test_m5(8)
        contacto = array_test_m5(9)
        observaciones = array_test_m5(10)
        nombre_master = array_test_m5(11)
        Dim tabla_cierre As New Recordset
        ' The array has indexes 0 to 3. Only 0 to 2 are set, and only those go into the
        ' notification payload.
        Dim array_msgs(3) As String
        array_msgs(0) = ""
        array_msgs(1) = ""
        array_msgs(2) = ""

        Try
            ' Doubling single quotes keeps a value such as O'Brien inside the SQL string literal.
            ' The concatenation with "" turns Nothing into an empty string first.
            Dim cuenta_sql As String = Replace(cuenta & "", "'", "''")
            Dim num_part_sql As String = Replace(num_part & "", "'", "''")
            tabla_cierre.Open("select * from autotest where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            ' One autotest row per account and partition. An existing row is updated; otherwise a
            ' new one is inserted with the same values.
            If Not tabla_cierre.EOF Then
                Try
                    ' Resets temp1 to '0' and stamps the local time and date as text, for example
                    ' hor_ini '14:05:09'.
                    dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.5 - autotest_CID update" & ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - autotest_CID update - " & cuenta & " - " & zona & " num_part: " & num_part & " codigo: " & codigo & " particion:" & part & " descrip: " & descrip)
                End Try
            Else
                Try
                    ' The insert failure is caught here, so execution still reaches the history,
                    ' timer and notification steps.
                    dbs.Execute("insert into autotest (temp1,hor_ini,fecha,cuenta_mst,num_part)values('0','" + Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") + "','" + Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") + "','" & cuenta_sql & "','" & num_part_sql & "')")
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.5 - autotest_CID update" & ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - autotest_CID insert - " & cuenta & " - " & zona & " num_part: " & num_part & " codigo: " & codigo & " particion:" & part & " descrip: " & descrip)
                End Try
            End If
            ' The recordset is only used to test for an existing row, so it is closed before the
            ' slower history and notification work.
            tabla_cierre.Close()
            Try
                ' Only the exact value "English" selects the English label. Any other value,
                ' including empty, writes the Spanish one.
                If idioma = "English" Then
                    hist_dat_id(cuenta, num_part, codigo, tipo, cliente, descrip, zona, part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", observaciones, nombre_master, Nothing)
                Else
                    hist_dat_id(cuenta, num_part, codigo, tipo, cliente, descrip, zona, part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", observaciones, nombre_master, Nothing)
                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - AutoTest CID - Histdat - Cierre_CID")
            End Try

            ' A failure in hist_dat_id is caught just above, so the timers are still cleared when
            ' the history write fails.
            elim_tmp(cuenta, num_part, zona, part, "ATNR", "", "")

            ' A 15-entry payload built from Object values converted to String. Entries 9 and 10
            ' are empty, 11 to 13 carry array_msgs, and the last is Nothing.
            Dim array_lines_print As String() = {cuenta, zona, part, tipo, cliente, codigo, descrip, num_part, telf_alt, "", "", array_msgs(0), array_msgs(1), array_msgs(2), Nothing}


            ' The field holds only the latest thread. Each call replaces the reference, and this
            ' method never waits for the thread to finish.
            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(array_lines_print)

        Catch ex As Exception
            Err.Clear()
            If tabla_cierre IsNot Nothing Then
                ' Closes only if the recordset is still open, so a failure after the earlier Close
                ' does not close it a second time.
                If tabla_cierre.State > 0 Then
                    tabla_cierre.Close()
                End If
                tabla_cierre = Nothing
            End If

            eventlog_control.WriteEntry("error :Module2.5 - autotest_CID " & ex.Message)
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - autotest_CID - " & cuenta & " - " & zona & " num_part: " & num_part & " codigo: " & codigo & " particion:" & part & " descrip: " & descrip)
        End Try
    End Sub
End Module
