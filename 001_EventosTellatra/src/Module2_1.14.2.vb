' Records an automatic test event for one account and receiver, then fans it out. It refreshes or
' creates the matching autotest row with the current local time and date, and writes a history
' entry labelled as an automatic system dispatch. It then clears temporary records through
' elim_tmp and starts a background thread for group SMS and mail notification. Failures in the row
' write or the history write are logged and skipped, so the later steps still run.
Imports System.IO.Ports
Partial Module Module2_1

    ''' <summary>
    ''' Reads fields by position, so the array needs at least 12 elements. A shorter array throws an
    ''' exception, which the outer handler logs.
    ''' </summary>
    Private Sub autotest_CID(array_test_m1 As Object())
        Dim num_cta As Object = array_test_m1(0)
        Dim num_rec As Object = array_test_m1(1)
        Dim linea As Object = array_test_m1(2)
        Dim hora_rec As Object = array_test_m1(3)
        Dim cod_evento As Object = array_test_m1(4)
        Dim c_modulo As Object = array_test_m1(5)
        Dim descrip_event As Object = array_test_m1(6)
        Dim particion As Object = array_test_m1(7)
        Dim tipo_cta As Object = array_test_m1(8)
        Dim zona As Object = array_test_m1(9)
        Dim multi_dip As Object = array_test_m1(10)
        Dim qualif As Object = array_test_m1(11)
        Dim rst_test As New ADODB.Recordset
        ' Declares four slots, indices 0 to 3. Only the first three are filled and forwarded at
        ' positions 11 to 13 of the notification array.
        Dim extras_array(3) As String
        extras_array(0) = ""
        extras_array(1) = ""
        extras_array(2) = ""
        Try
            ' Doubling single quotes keeps a value such as O'Neil from ending the SQL literal
            ' early, because these values are concatenated into the queries below.
            Dim cta_sql As String = Convert.ToString(num_cta).Replace("'", "''")
            Dim rec_sql As String = Convert.ToString(num_rec).Replace("'", "''")
            rst_test.Open("select * from autotest where cuenta_mst = '" & cta_sql & "' and num_part = '" & rec_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' A row that already exists is updated and a missing one is inserted, so this code
            ' never adds a second row for the same account and num_part pair.
            If rst_test.EOF = False Then
                Try
                    ' Resets temp1 to '0'. The time is formatted as 24-hour HH:mm:ss, so 3:05:09
                    ' PM becomes "15:05:09".
                    dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & cta_sql & "' and num_part = '" & rec_sql & "'")
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.1 - autotest_CID update" & ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - autotest_CID update" & " - " & num_cta & " - " & particion & " num_part: " & num_rec & " codigo: " & linea & " particion:" & tipo_cta & " descrip: " & descrip_event)
                End Try
            Else
                Try
                    dbs.Execute("insert into autotest (temp1,hor_ini,fecha,cuenta_mst,num_part)values('0','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & cta_sql & "','" & rec_sql & "')")
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.1 - autotest_CID update" & ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - autotest_CID insert" & " - " & num_cta & " - " & particion & " num_part: " & num_rec & " codigo: " & linea & " particion:" & tipo_cta & " descrip: " & descrip_event)
                End Try
            End If
            ' Closes the recordset in both branches, because each inner handler swallows its own
            ' error.
            rst_test.Close()
            Try
                ' Any idioma value other than exactly "English" gets the Spanish label.
                If idioma = "English" Then
                    hist_dat_id({num_cta, num_rec, linea, cod_evento, c_modulo, descrip_event, particion, tipo_cta, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", multi_dip, qualif, Nothing})
                Else
                    hist_dat_id({num_cta, num_rec, linea, cod_evento, c_modulo, descrip_event, particion, tipo_cta, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", multi_dip, qualif, Nothing})
                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.1 - AutoTest CID - Histdat - Cierre_CID")
            End Try
            ' Runs even when the history write failed, because that failure is caught and
            ' swallowed above.
            elim_tmp(num_cta, num_rec, particion, tipo_cta, "ATNR", "", "")
            ' Holds 15 slots. Indices 9 and 10 are empty strings and index 14 is never set.
            Dim array_mail_group(14) As String
            array_mail_group(0) = num_cta
            array_mail_group(1) = particion
            array_mail_group(2) = tipo_cta
            array_mail_group(3) = cod_evento
            array_mail_group(4) = c_modulo
            array_mail_group(5) = linea
            array_mail_group(6) = descrip_event
            array_mail_group(7) = num_rec
            array_mail_group(8) = hora_rec
            array_mail_group(9) = ""
            array_mail_group(10) = ""
            array_mail_group(11) = extras_array(0)
            array_mail_group(12) = extras_array(1)
            array_mail_group(13) = extras_array(2)
            ' The shared field is overwritten on every call. The notification runs on its own
            ' thread, so this sub returns without waiting for it.
            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(array_mail_group)
        Catch ex As Exception
            Err.Clear()
            ' Closes the recordset only when State shows it is still open, for example when an
            ' error struck before the normal close.
            If rst_test IsNot Nothing Then
                If rst_test.State > 0 Then
                    rst_test.Close()
                End If
                rst_test = Nothing
            End If
            eventlog_control.WriteEntry("error :Module2.1 - autotest_CID " & ex.Message)
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - autotest_CID - " & num_cta & " - " & particion & " num_part: " & num_rec & " codigo: " & linea & " particion:" & tipo_cta & " descrip: " & descrip_event)
        End Try
    End Sub


End Module
