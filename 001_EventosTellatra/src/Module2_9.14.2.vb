' Records an automatic test event for an account partition. The autotest row keyed by account and
' partition is refreshed or created with the current local time and date. A history entry is then
' written, matching temporary records are removed through elim_tmp, and notification handling is
' handed to a background thread. Every value placed into SQL text passes through autotest_sql_text
' first. The update, insert and history steps log their own failures and let later steps run,
' while any other failure stops the sequence.
Imports System.Threading
Imports ADODB
Partial Module Module2_9

    ''' <summary>
    ''' Doubles single quotes so the value can sit inside a quoted SQL literal, e.g. a'b becomes
    ''' a''b; a Nothing value becomes an empty string through the concatenation.
    ''' </summary>
    Private Function autotest_sql_text(value As Object) As String
        Return Replace(CStr(value & ""), "'", "''")
    End Function

    ''' <summary>
    ''' Expects at least twelve elements in the order read below; indexes 10 and 11 are used only in
    ''' the history entry.
    ''' </summary>
    Private Sub autotest_CID(array_test_m9 As Object())
        Dim account_CID = array_test_m9(0)
        Dim part_CID = array_test_m9(1)
        Dim code_CID = array_test_m9(2)
        Dim number_CID = array_test_m9(3)
        Dim mins_CID = array_test_m9(4)
        Dim time_CID = array_test_m9(5)
        Dim qualifier_CID = array_test_m9(6)
        Dim zone_CID = array_test_m9(7)
        Dim user_type_CID = array_test_m9(8)
        Dim groups_CID = array_test_m9(9)
        Dim blo_name = array_test_m9(10)
        Dim sc_time_CID = array_test_m9(11)
        Dim return_Array As String()
        Dim recordset_CID As New Recordset
        ' Four slots: the first three are set to empty strings and the fourth stays Nothing; the
        ' first three fill positions 11 to 13 of the notification array.
        Dim array_2(3) As String
        array_2(0) = ""
        array_2(1) = ""
        array_2(2) = ""
        Try
            recordset_CID.Open("select * from autotest where cuenta_mst = '" & autotest_sql_text(account_CID) & "' and num_part = '" & autotest_sql_text(part_CID) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly, CommandTypeEnum.adCmdUnspecified)
            ' An existing row is reset rather than a second one inserted, so this code writes at
            ' most one autotest row per account and partition.
            If recordset_CID.EOF = False Then
                Try
                    dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & autotest_sql_text(account_CID) & "' and num_part = '" & autotest_sql_text(part_CID) & "'")
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.9 - autotest_CID update" & ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - autotest_CID update - " & account_CID & " - " & zone_CID & " num_part: " & part_CID & " codigo: " & code_CID & " particion:" & user_type_CID & " descrip: " & qualifier_CID)
                End Try
            Else
                Try
                    dbs.Execute("insert into autotest (temp1,hor_ini,fecha,cuenta_mst,num_part)values('0','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & autotest_sql_text(account_CID) & "','" & autotest_sql_text(part_CID) & "')")
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.9 - autotest_CID update" & ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - autotest_CID insert - " & account_CID & " - " & zone_CID & " num_part: " & part_CID & " codigo: " & code_CID & " particion:" & user_type_CID & " descrip: " & qualifier_CID)
                End Try
            End If
            ' Closed before the history and notification steps, so the read cursor is not held
            ' while they run.
            recordset_CID.Close()
            Try
                ' Only the dispatch label depends on the language setting; every other field
                ' passed is the same.
                If idioma = "English" Then
                    hist_dat_id({account_CID, part_CID, code_CID, mins_CID, time_CID, qualifier_CID, zone_CID, user_type_CID, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", blo_name, sc_time_CID, Nothing})
                Else
                    hist_dat_id({account_CID, part_CID, code_CID, mins_CID, time_CID, qualifier_CID, zone_CID, user_type_CID, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", blo_name, sc_time_CID, Nothing})
                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - AutoTest CID - Histdat - Cierre_CID")
            End Try
            Call elim_tmp(account_CID, part_CID, zone_CID, user_type_CID, "ATNR", "", "")
            ' Reorders the input for the notifier: account, zone, user type, minutes, time, code,
            ' qualifier, partition, number, then two empty strings, the three array_2 entries and
            ' a trailing Nothing, fifteen elements in all.
            return_Array = {account_CID, zone_CID, user_type_CID, mins_CID, time_CID, code_CID, qualifier_CID, part_CID, number_CID, "", "", array_2(0), array_2(1), array_2(2), Nothing}
            ' A new thread lets this sub return without waiting on notifications; the module-level
            ' thread field is replaced on every call.
            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(return_Array)
        Catch ex As Exception
            Err.Clear()
            ' Closes the recordset only if it is still open, since the failure may have come
            ' before Open succeeded or after Close.
            If IsNothing(recordset_CID) = False Then
                If recordset_CID.State > 0 Then recordset_CID.Close()
                recordset_CID = Nothing
            End If
            eventlog_control.WriteEntry("error :Module2.9 - autotest_CID " & ex.Message)
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - autotest_CID - " & account_CID & " - " & zone_CID & " num_part: " & part_CID & " codigo: " & code_CID & " particion:" & user_type_CID & " descrip: " & qualifier_CID)
        End Try
    End Sub

End Module
