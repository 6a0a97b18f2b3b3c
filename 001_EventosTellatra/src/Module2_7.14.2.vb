' Records that an account partition has reported its automatic test. The autotest row for that
' account and partition is reset with the current local time and date. A history entry is written
' under a system-dispatch label in the configured language, and the pending ATNR item is removed
' through elim_tmp. Group notification is then handed to a background thread. Each stage has its
' own error handler, so a failed write is logged and the later stages still run.
Imports System.Math
Imports ADODB
Imports System.Threading.Thread
Partial Module Module2_7

    ''' <summary>
    ''' Reads array_test_m7 by position and needs at least twelve elements; a shorter array fails
    ''' before the Try, so the exception reaches the caller.
    ''' </summary>
    Private Sub autotest_CID(ByVal array_test_m7() As Object)

        Dim numcta_m7 = array_test_m7(0), num_part_m7 = array_test_m7(1), cid_m7 = array_test_m7(2), cod1_st = array_test_m7(3), cod2_st = array_test_m7(4), cid_arr = array_test_m7(5), chk_part1 = array_test_m7(6), descrip = array_test_m7(7), part_m7 = array_test_m7(8), sector1 = array_test_m7(9), user = array_test_m7(10), sms_msg = array_test_m7(11)
        ' Only the account and partition go into SQL, so only they are escaped by doubling single
        ' quotes, e.g. O'Hara becomes O''Hara; appending an empty string turns a Nothing element
        ' into an empty string.
        Dim numcta_sql As String = Replace(numcta_m7 & "", "'", "''")
        Dim num_part_sql As String = Replace(num_part_m7 & "", "'", "''")
        Dim rs_autotest As New ADODB.Recordset
        ' The three contact slots stay empty strings and are passed unchanged to the notifier.
        Dim datas_group_contacts(3) As String
        datas_group_contacts(0) = ""
        datas_group_contacts(1) = ""
        datas_group_contacts(2) = ""
        Try


            ' Each account and partition keeps one autotest row: it is updated if found and
            ' inserted if not. Open is read-only because the recordset is only checked for EOF.
            rs_autotest.Open("select * from autotest where cuenta_mst = '" & numcta_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_autotest.EOF = False Then
                Try
                    ' Resets temp1 to '0' and restarts the time and date from now, stored as
                    ' HH:mm:ss and dd/MM/yyyy text.
                    dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & numcta_sql & "' and num_part = '" & num_part_sql & "'")
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.7 - autotest_CID update" & ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.7 - autotest_CID update - " & numcta_m7 & " - " & descrip & " num_part: " & num_part_m7 & " codigo: " & cid_m7 & " particion:" & part_m7 & " descrip: " & chk_part1)
                End Try
            Else
                Try
                    dbs.Execute("insert into autotest (temp1,hor_ini,fecha,cuenta_mst,num_part)values('0','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & numcta_sql & "','" & num_part_sql & "')")
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.7 - autotest_CID update" & ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.7 - autotest_CID insert - " & numcta_m7 & " - " & descrip & " num_part: " & num_part_m7 & " codigo: " & cid_m7 & " particion:" & part_m7 & " descrip: " & chk_part1)
                End Try

            End If
            rs_autotest.Close()




            Try
                ' Only the dispatcher label differs between the two calls; any idioma other than
                ' English gets the Spanish text.
                If idioma = "English" Then
                    hist_dat_id(numcta_m7, num_part_m7, cid_m7, cod2_st, cid_arr, chk_part1, descrip, part_m7, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", user, sms_msg, Nothing)
                Else
                    hist_dat_id(numcta_m7, num_part_m7, cid_m7, cod2_st, cid_arr, chk_part1, descrip, part_m7, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", user, sms_msg, Nothing)
                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.7 - AutoTest CID - Histdat - Cierre_CID")
            End Try


            ' Runs whether or not the history write succeeded.
            elim_tmp(numcta_m7, num_part_m7, descrip, part_m7, "ATNR", "", "")

            Dim arr_95 As String() = {numcta_m7, descrip, part_m7, cod2_st, cid_arr, cid_m7, chk_part1, num_part_m7, cod1_st, "", "", datas_group_contacts(0), datas_group_contacts(1), datas_group_contacts(2), Nothing}
            ' The shared thread_sms_whats field is overwritten on each call, so it refers only to
            ' the latest notifier thread, which this method does not wait for.
            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(arr_95)

        Catch ex As Exception
            Err.Clear()
            ' Closes the recordset only when its State is above zero, because the failure may
            ' happen before Open or after Close.
            If Not rs_autotest Is Nothing Then
                If rs_autotest.State > 0 Then
                    rs_autotest.Close()
                End If
                rs_autotest = Nothing
            End If
            eventlog_control.WriteEntry("error :Module2.7 - autotest_CID " & ex.Message)
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - autotest_CID - " & numcta_m7 & " - " & descrip & " num_part: " & num_part_m7 & " codigo: " & cid_m7 & " particion:" & part_m7 & " descrip: " & chk_part1)

        End Try

    End Sub
End Module
