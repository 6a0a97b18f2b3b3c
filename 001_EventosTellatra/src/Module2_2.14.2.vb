' Records an automatic test signal for one key pair. It looks up the autotest row that matches the
' first two array items and either updates that row's start time and date or inserts a new row. It
' then writes a history entry, clears pending temporary entries tagged "ATNR" and starts a
' background notification thread. cmd_autotest builds each parameterized command used here and
' binds the two key values to the two ? placeholders in order. If the update or insert fails, the
' error is logged and the history, cleanup and notification steps still run; any other failure
' skips the remaining steps and closes the recordset.
Imports System.Threading
Imports ADODB

Partial Module Module2_2

    Private Sub autotest_CID(ByVal array_test_m2 As Object())
        Dim cta As Object, cta_mst As Object, cod_ev As Object, equip As Object, client As Object, dvr_ip As Object, dvr_cam As Object
        Dim zona As Object, cam_amp As Object, prioridad As Object, particion As Object

        ' Items 0 through 11 are read by position, so the caller must pass at least 12 items;
        ' these reads are outside the Try, so a shorter array throws back to the caller.
        cod_ev = array_test_m2(0)
        cta = array_test_m2(1)
        cta_mst = array_test_m2(2)
        equip = array_test_m2(3)
        client = array_test_m2(4)
        dvr_ip = array_test_m2(5)
        dvr_cam = array_test_m2(6)
        particion = array_test_m2(7)
        zona = array_test_m2(8)
        cam_amp = array_test_m2(9)
        prioridad = array_test_m2(10)
        Dim user_cod = array_test_m2(11)

        Dim rd_m2_2 As New ADODB.Recordset
        Dim cid_msg(3) As String
        cid_msg(0) = ""
        cid_msg(1) = ""
        cid_msg(2) = ""


        Try
            ' Item 0 binds to cuenta_mst and item 1 to num_part; the recordset is used only to
            ' test whether a matching row already exists.
            rd_m2_2.Open(cmd_autotest("select * from autotest where cuenta_mst = ? and num_part = ?", cod_ev, cta), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Not rd_m2_2.EOF Then
                Try
                    ' Resets temp1 to '0' and stamps the current local time and date; converting
                    ' to UTC and back leaves the local time unchanged, so 14:05:09 local is stored
                    ' as 14:05:09.
                    cmd_autotest("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = ? and num_part = ?", cod_ev, cta).Execute()
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.2 - autotest_CID update" & ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - autotest_CID update - " & cod_ev & " - " & particion & " num_part: " & cta & " codigo: " & cta_mst & " particion:" & zona & " descrip: " & dvr_cam)
                End Try
            Else
                Try
                    ' Creates the row with the same values the update would set, so after either
                    ' branch the pair has temp1 '0' and a fresh time and date.
                    cmd_autotest("insert into autotest (temp1,hor_ini,fecha,cuenta_mst,num_part)values('0','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "',?,?)", cod_ev, cta).Execute()
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.2 - autotest_CID update" & ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - autotest_CID insert - " & cod_ev & " - " & particion & " num_part: " & cta & " codigo: " & cta_mst & " particion:" & zona & " descrip: " & dvr_cam)
                End Try

            End If

            rd_m2_2.Close()
            Try
                ' Only the label in slot 10 depends on idioma; every other slot of the history
                ' record is the same, and the last slot is passed as Nothing.
                If idioma = "English" Then
                    hist_dat_id({cod_ev, cta, cta_mst, client, dvr_ip, dvr_cam, particion, zona, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", prioridad, user_cod, Nothing})
                Else
                    hist_dat_id({cod_ev, cta, cta_mst, client, dvr_ip, dvr_cam, particion, zona, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", prioridad, user_cod, Nothing})
                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - AutoTest CID - Histdat - Cierre_CID")
            End Try

            elim_tmp(cod_ev, cta, particion, zona, "ATNR", "", "")

            'INICIO MONITOREO
            Dim array_mon(14) As String
            array_mon(0) = cod_ev
            array_mon(1) = particion
            array_mon(2) = zona
            array_mon(3) = client
            array_mon(4) = dvr_ip
            array_mon(5) = cta_mst
            array_mon(6) = dvr_cam
            array_mon(7) = cta
            array_mon(8) = equip
            array_mon(9) = ""
            array_mon(10) = ""
            ' cid_msg holds only empty strings here, so operator, state and message go out blank,
            ' like items 9 and 10, and item 14 stays Nothing.
            array_mon(11) = cid_msg(0) 'operador
            array_mon(12) = cid_msg(1) 'Estado
            array_mon(13) = cid_msg(2) 'mensaje
            ' Notification runs on its own thread so this method does not wait for it; the shared
            ' field is replaced on each call and keeps only the latest thread.
            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(array_mon)
            'FIN MONITOREO
        Catch ex As Exception
            Err.Clear()
            If Not rd_m2_2 Is Nothing Then
                ' State > 0 means the recordset is still open, which avoids a second Close when
                ' the failure came after it was already closed.
                If rd_m2_2.State > 0 Then rd_m2_2.Close()
                rd_m2_2 = Nothing
            End If
            eventlog_control.WriteEntry("error :Module2.2 - autotest_CID " & ex.Message)
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - autotest_CID - " & cod_ev & " - " & particion & " num_part: " & cta & " codigo: " & cta_mst & " particion:" & zona & " descrip: " & dvr_cam)
        End Try

    End Sub

    ''' <summary>
    ''' Returns an unexecuted command on DBS whose two input parameters are appended in the order
    ''' cuenta, part, matching the order of the ? placeholders in sql.
    ''' </summary>
    Private Function cmd_autotest(ByVal sql As String, ByVal cuenta As Object, ByVal part As Object) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = DBS
        cmd.CommandText = sql
        For Each valor As Object In {cuenta, part}
            ' Appending "" turns Nothing into an empty string and numbers into their text form.
            Dim texto As String = valor & ""
            ' Declared size is the text length but never below 1, so "1234" gives size 4 and an
            ' empty value gives size 1.
            cmd.Parameters.Append(cmd.CreateParameter(, DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, texto.Length), texto))
        Next
        Return cmd
    End Function
End Module
